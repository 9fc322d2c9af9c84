' Stand-in for the finance library (iCtcFinance.modBPFinance): only the members this application calls.
' Finance centres come from tblFinCenters (FinCenter, Description, DispOrder, IsDefault); the current one is
' kept in Session("FinCenter").
Imports iControls

Namespace iCtcFinance
    Public Module modBPFinance
        ' Lists the centres in ddl and selects the current one (else the default); ddl and lbl are hidden when
        ' there are none.
        Public Sub PopulateFinCenters(ByVal ddl As ListControl, ByVal lbl As Label)
            Dim dt As DataTable = StubDb.GetTable("", "SELECT FinCenter, Description, IsDefault FROM tblFinCenters ORDER BY DispOrder, FinCenter")
            ddl.DataValueField = "FinCenter"
            ddl.DataTextField = "Description"
            ddl.DataSource = dt
            ddl.DataBind()
            Dim Cur As String = CStr(HttpContext.Current.Session("FinCenter") & "")
            If Len(Cur) = 0 Then
                For Each r As DataRow In dt.Rows
                    If Not IsDBNull(r("IsDefault")) AndAlso CBool(r("IsDefault")) Then Cur = r("FinCenter")
                Next
            End If
            Dim li As ListItem = ddl.Items.FindByValue(Cur)
            If li IsNot Nothing Then ddl.ClearSelection() : li.Selected = True
            ddl.Visible = dt.Rows.Count > 0
            lbl.Visible = ddl.Visible
        End Sub

        ' Makes FinCenter the current centre for this session. (The second argument is not used by this stand-in.)
        Public Sub SetCurFinCenter(ByVal FinCenter As String, ByVal Arg2 As Boolean)
            HttpContext.Current.Session("FinCenter") = FinCenter
        End Sub
    End Module
End Namespace
