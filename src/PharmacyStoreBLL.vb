Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Reads the store's parameters, stock and movements from the PharmacyStore database named in
    ''' Web.config. Each method fills one DataTable from one SELECT.
    ''' </summary>
    Public Class PharmacyStoreBLL

        ''' <summary>
        ''' The store parameter row: psn_min, psn_med and psn_max, the look-back day counts.
        ''' </summary>
        Public Function GetStoreParameters() As DataTable
            Return GetTable("SELECT psn_min, psn_med, psn_max FROM store_parameter")
        End Function

        ''' <summary>
        ''' Store issues to the pharmacy from dtFrom to dtTo, both days included, summed per item
        ''' of the category: IT_CODE, ITC_DESC, sin_qty.
        ''' </summary>
        Public Function GetSalesMedicineOnDates(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal strCategoryCode As String) As DataTable
            Return GetTable("SELECT i.it_code, i.itc_desc, SUM(s.sin_qty) AS sin_qty FROM store_issue s JOIN item i ON i.it_code = s.it_code " +
                            "WHERE i.cat_code = @cat AND s.sin_date BETWEEN @from AND @to GROUP BY i.it_code, i.itc_desc",
                            New NpgsqlParameter("cat", strCategoryCode), DateParameter("from", dtFrom), DateParameter("to", dtTo))
        End Function

        ''' <summary>
        ''' Pharmacy sales from dtFrom to dtTo, both days included, summed per item of the category:
        ''' IT_CODE, ITC_DESC, sin_qty.
        ''' </summary>
        Public Function GetSalesPharmacyMedicineOnDates(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal strCategoryCode As String) As DataTable
            Return GetTable("SELECT i.it_code, i.itc_desc, SUM(s.sal_qty) AS sin_qty FROM pharmacy_sale s JOIN item i ON i.it_code = s.it_code " +
                            "WHERE i.cat_code = @cat AND s.sal_date BETWEEN @from AND @to GROUP BY i.it_code, i.itc_desc",
                            New NpgsqlParameter("cat", strCategoryCode), DateParameter("from", dtFrom), DateParameter("to", dtTo))
        End Function

        ''' <summary>
        ''' The store's quantity on hand per item of the category: IT_CODE, qty.
        ''' </summary>
        Public Function GetStoreIssueSales(ByVal strCategoryCode As String) As DataTable
            Return GetTable("SELECT s.it_code, s.qty FROM store_stock s JOIN item i ON i.it_code = s.it_code WHERE i.cat_code = @cat",
                            New NpgsqlParameter("cat", strCategoryCode))
        End Function

        ''' <summary>
        ''' The pharmacy's stock per item of the category: IT_CODE, qty.
        ''' </summary>
        Public Function GetPharmacyStoreSales(ByVal strCategoryCode As String) As DataTable
            Return GetTable("SELECT s.it_code, s.qty FROM pharmacy_stock s JOIN item i ON i.it_code = s.it_code WHERE i.cat_code = @cat",
                            New NpgsqlParameter("cat", strCategoryCode))
        End Function

        Private Function DateParameter(ByVal strName As String, ByVal dtValue As Date) As NpgsqlParameter
            Return New NpgsqlParameter(strName, NpgsqlTypes.NpgsqlDbType.Date) With {.Value = dtValue.Date}
        End Function

        Private Function GetTable(ByVal strSql As String, ByVal ParamArray arrParameters() As NpgsqlParameter) As DataTable
            Dim dtResult As New DataTable
            Using cn As New NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PharmacyStore").ConnectionString)
                Using cmd As New NpgsqlCommand(strSql, cn)
                    cmd.Parameters.AddRange(arrParameters)
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(dtResult)
                    End Using
                End Using
            End Using
            Return dtResult
        End Function

    End Class

End Namespace
