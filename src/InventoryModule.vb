Imports POSMySQL.POSControl
Imports POSMySQL.GlobalFunctions
Imports MySql.Data.MySqlClient

''' <summary>
''' Holds the inventory queries, which run through the shared database helper in objDB on a
''' connection the caller supplies.
''' </summary>
Public Class InventoryModule


#Region "Import Form Variables"
    Private objDB As New CDBUtil
    Private DateTimeUtil As New MyDateTime
    Private FormatDocNumber As New FormatText()

#End Region

#Region "Material Plus minus details"
    ''' <summary>
    ''' Builds one SQL query from the filters given and returns the document detail lines that
    ''' match, together with their document, type, material, unit, vendor and staff names. StartDate
    ''' and EndDate are joined into the SQL text as they are, so they must already be valid SQL date
    ''' expressions.
    ''' </summary>
    Public Function MaterialDocumentType(ByVal ProductLevelID As Integer, _
                                         ByVal DocTypeIDList As String, _
                                         ByVal MaterialID As Integer, _
                                         ByVal StartDate As String, _
                                         ByVal EndDate As String, _
                                         ByVal LangID As Integer, _
                                         ByVal objCnn As MySqlConnection) As DataTable
        Dim CmdTxt As String
        Dim CmdWhere As String
        ' A MaterialID of zero or less adds no product filter, so every material is returned.
        If MaterialID > 0 And IsNumeric(MaterialID) Then
            CmdWhere += " AND c.ProductID=" & MaterialID.ToString
        End If
        If ProductLevelID > 0 And IsNumeric(ProductLevelID) Then
            ' Only an exact list of "3" or "1000" takes this branch, and a list such as "3,1000"
            ' does not. With ProductLevelID 5, it adds " AND b.ProductLevelID=1 AND b.ToInvID=5",
            ' which matches documents by their destination inventory.
            If DocTypeIDList = "3" Or DocTypeIDList = "1000" Then
                'Nhập kho
                CmdWhere += " AND b.ProductLevelID=1 AND b.ToInvID=" & ProductLevelID.ToString

            Else
                CmdWhere += " AND b.ProductLevelID=" & ProductLevelID.ToString
            End If
            
        End If
        ' The lists "17" and "1002" accept document statuses 2, 3 and 4, and every other list
        ' accepts status 2 only.
        If DocTypeIDList = "17" Or DocTypeIDList = "1002" Then
            CmdWhere += " AND b.DocumentStatus IN (2,3,4)"
        Else
            CmdWhere += " AND b.DocumentStatus=2"
        End If

        If LangID > 0 And IsNumeric(LangID) Then
            CmdWhere += " AND a.LangID=" & LangID.ToString
        End If

        ' DocTypeIDList is a raw comma-separated list of IDs such as "3,17". An empty list adds no
        ' type filter.
        If DocTypeIDList <> "" Then
            CmdWhere += " AND a.DocumentTypeID IN (" + DocTypeIDList + ")"
        End If

        ' The date range includes StartDate and excludes EndDate. Each row is one docdetail line,
        ' and the outer joins keep lines that have no matching material, unit, vendor or staff,
        ' leaving those columns null.
        CmdTxt = "select CONCAT(s.StaffFirstName,' ',s.StaffLastName) AS ApproveStaff,CONCAT(s1.StaffFirstName,' ',s1.StaffLastName) AS InputStaff," & _
                 "a.DocumentTypeName,a.CalculateStandardProfitLoss,a.DocumentTypeID,b.DocumentDate,b.DocumentMonth,b.DocumentYear,b.DocumentNumber,a.MovementInStock, " & _
                 "b.DocumentID,b.ShopID,b.ProductLevelID,c.*,m.MaterialName,m.MaterialID,d.UnitSmallID,d.UnitSmallName," & _
                 "b.VendorID,b.VendorGroupID,b.VendorShopID,v.VendorName " & _
                 "from documenttype a " & _
                 "inner join document b ON a.DocumentTypeID=b.DocumentTypeID AND a.ShopID=b.ShopID " & _
                 "inner join docdetail c ON b.DocumentID=c.DocumentID AND b.ShopID=c.ShopID " & _
                 "left outer join materials m ON c.ProductID=m.MaterialID " & _
                 "left outer join UnitSmall d ON c.ProductUnit=d.UnitSmallID " & _
                 "left outer join Vendors v ON b.VendorID=v.VendorID AND b.VendorGroupID=v.VendorGroupID AND b.VendorShopID=v.ShopID " & _
                 "left outer join Staffs s ON b.ApproveBy=s.StaffID " & _
                 "left outer join Staffs s1 ON b.InputBy=s1.StaffID " & _
                 "where b.DocumentDate >= " & StartDate & " AND b.DocumentDate < " & EndDate & CmdWhere & _
                 " Order By b.DocumentDate,b.DocumentYear,b.DocumentMonth,b.DocumentNumber"

        Return objDB.List(CmdTxt, objCnn)
    End Function
#End Region

End Class
