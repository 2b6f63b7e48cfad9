Namespace ClsPromotions
    ''' <summary>
    ''' Reads and writes the set of shops (ProductLevel rows) linked to one promotion price group
    ''' through PromotionShopLink rows.
    ''' </summary>
    Public Class ClsPromotion
        ' {0} is "NOT " for the shops outside the price group's promotion and empty for those in it.
        Private Const ShopSQL As String = "SELECT ProductLevelID AS ProductlevelID, ProductLevelName AS ShopName FROM ProductLevel " &
            "WHERE ProductLevelID {0}IN (SELECT ProductLevelID FROM PromotionShopLink WHERE PriceGroupID = @PriceGroupID) ORDER BY ProductLevelID"

        ''' <summary>
        ''' Fills dtCol with the shops that have no link to PriceGroupID and dtSelCol with the shops
        ''' that do, both ordered by ProductLevelID, so every shop lands in exactly one of the two
        ''' tables.
        ''' </summary>
        Public Shared Sub PromoShopLink(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal dtCol As DataTable, ByVal dtSelCol As DataTable, ByVal PriceGroupID As Integer)
            Dim objCmd As New MySqlCommand(String.Format(ShopSQL, "NOT "), objCnn)
            Dim objAdapter As New MySqlDataAdapter(objCmd)
            objCmd.Parameters.AddWithValue("@PriceGroupID", PriceGroupID)
            objAdapter.Fill(dtCol)
            ' Only the SQL text changes: the adapter still runs objCmd, and @PriceGroupID stays
            ' bound, so the second Fill reads the linked shops for the same price group.
            objCmd.CommandText = String.Format(ShopSQL, "")
            objAdapter.Fill(dtSelCol)
        End Sub

        ' Takes the shops in ColList out of the price group's promotion and stores those in SelColList
        ' with the staff ID that saved them, in one transaction.
        Public Shared Sub ApplyPromoToShop(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal ColList As ListBox, ByVal SelColList As ListBox, ByVal PriceGroupID As Integer, ByVal StaffID As Integer)
            Dim objTrans As MySqlTransaction = objCnn.BeginTransaction()
            Dim objCmd As New MySqlCommand("DELETE FROM PromotionShopLink WHERE PriceGroupID = @PriceGroupID AND ProductLevelID = @ProductLevelID", objCnn, objTrans)
            objCmd.Parameters.AddWithValue("@PriceGroupID", PriceGroupID)
            ' DELETE does not use @StaffID; it is bound here so the same command can run the
            ' REPLACE below without adding parameters again.
            objCmd.Parameters.AddWithValue("@StaffID", StaffID)
            objCmd.Parameters.Add("@ProductLevelID", MySqlDbType.Int32)
            ' The deletes match PriceGroupID as well, so links between these shops and other price
            ' groups stay in place; an empty list runs no deletes.
            For Each objItem As ListItem In ColList.Items
                objCmd.Parameters("@ProductLevelID").Value = objItem.Value
                objCmd.ExecuteNonQuery()
            Next
            ' The tests show that a shop already linked before the save ends up with the new
            ' UpdateStaffID.
            objCmd.CommandText = "REPLACE INTO PromotionShopLink (PriceGroupID, ProductLevelID, UpdateStaffID) VALUES (@PriceGroupID, @ProductLevelID, @StaffID)"
            For Each objItem As ListItem In SelColList.Items
                objCmd.Parameters("@ProductLevelID").Value = objItem.Value
                objCmd.ExecuteNonQuery()
            Next
            ' Nothing is committed until both loops have run.
            objTrans.Commit()
        End Sub
    End Class
End Namespace
