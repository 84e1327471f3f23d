Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports MyCoreTools
Imports MyCoreTools.EnumFun
Imports MyDBTools
Imports MySessionTools
Imports MyWebScriptTools
Imports DB.ActPayee.DAT

''' <summary>
''' The host's part: places the header and the lines, hands both what they read on every request, and runs the
''' buttons on both, in one transaction where both write. Query string: aceYear, aceNo, aceKind.
''' </summary>
Public Class ActPayeePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Session key of the line list. The lines control keeps its rows under it, and Save counts and
    ''' sums them from it. It also goes into the line editor's URL so that window edits the same
    ''' list.
    ''' </summary>
    Private Const DtlSessionID As String = "ActPayeeDtlList"
    ' The controls' default temp table: their TableName is left unset, so they fall back to it.
    Private Const DtlTableName As String = "ZTempActPayeeDtl"

    Protected WithEvents ucMain As UI.ActPayee.UC.UCActPayeeMain
    Protected WithEvents ucDtl As UI.ActPayee.UC.UCActPayeeDtl
    ''' <summary>
    ''' The enabled state of each button is set again on every render in Page_PreRender, so state
    ''' set elsewhere does not last.
    ''' </summary>
    Protected WithEvents btnAdd, btnEdit, btnReject, btnSave, btnDelete, btnCancel As Button
    Protected btnNewLine As System.Web.UI.HtmlControls.HtmlInputButton

    Private Property Action As PageAction
        Get
            ' With nothing in view state, as on the first request, the page opens read-only in
            ' View.
            Return If(ViewState("PageAction"), PageAction.View)
        End Get
        Set(ByVal value As PageAction)
            ViewState("PageAction") = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by Reject and cleared by Save and Cancel. While it is True the header is shown
    ''' read-only and the new-line button is disabled, so only the lines can be changed.
    ''' </summary>
    Private Property DtlPass As Boolean
        Get
            Return If(ViewState("DtlPass"), False)
        End Get
        Set(ByVal value As Boolean)
            ViewState("DtlPass") = value
        End Set
    End Property

    Private Property AceYear As Integer
        Get
            Return CInt(ViewState("AceYear"))
        End Get
        Set(ByVal value As Integer)
            ViewState("AceYear") = value
        End Set
    End Property

    Private Property AceNo As Integer
        Get
            ' CInt of a missing view-state entry gives 0. PreRender treats 0 as no batch and
            ' disables Edit, Reject and Delete.
            Return CInt(ViewState("AceNo"))
        End Get
        Set(ByVal value As Integer)
            ViewState("AceNo") = value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' Read only on the first request. Afterwards view state carries the key, so Add can
            ' change it without the query string taking it back. Val gives 0 for an absent aceNo
            ' and stops at the first non-digit, e.g. "12x" gives 12.
            AceYear = If(Request.QueryString("aceYear"), SessionManager.Default_Year.ToString)
            AceNo = Val(Request.QueryString("aceNo"))
        End If
        ' Rebuilt on every request because the controls get their parameters afresh each time.
        Dim box As New ParamsBox
        box.Add(Request.QueryString)
        ucMain.PageParamsBox = box
        ucDtl.PageParamsBox = box
        ucMain.AceKind = box("aceKind")
        ucDtl.AceKind = box("aceKind")
        ucDtl.SessionID = DtlSessionID
        ' Runs before any button handler, so the controls hold the action, year and number when
        ' their own events fire.
        HandOn()
    End Sub

    Private Sub HandOn()
        ' During a reject, Action is Edit but the header still gets View.
        ucMain.PageAction = If(DtlPass, PageAction.View, Action)
        ucDtl.PageAction = Action
        ucDtl.DtlPass = DtlPass
        ucMain.AceYear = AceYear
        ucMain.AceNo = AceNo
        ucDtl.AceYear = AceYear
        ucDtl.AceNo = AceNo
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Dim isView As Boolean = Action = PageAction.View
        btnAdd.Enabled = isView
        btnEdit.Enabled = isView AndAlso AceNo <> 0
        btnReject.Enabled = isView AndAlso AceNo <> 0
        btnDelete.Enabled = isView AndAlso AceNo <> 0
        btnSave.Enabled = Not isView
        btnCancel.Enabled = Not isView
        btnNewLine.Disabled = isView OrElse DtlPass
        ' Built at each render from the current key, so after Add the editor opens the new batch.
        ' Year 7 and number 5 give "DtlEdit.aspx?aceYear=7&aceNo=5&SessionID=ActPayeeDtlList".
        ClientScript.RegisterClientScriptBlock(Me.GetType, "dtlEditUrl", "var dtlEditUrl = 'DtlEdit.aspx?aceYear=" & AceYear &
                                               "&aceNo=" & AceNo & "&SessionID=" & DtlSessionID & "';", True)
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        Action = PageAction.Add
        AceYear = SessionManager.Default_Year
        AceNo = 0
        ' The first hand-on carries AceNo 0 so the header adds a new batch.
        HandOn()
        ucMain.AddData()
        ' The number the header drew is read back and handed on again, so the lines are added
        ' under it.
        AceNo = ucMain.AceNo
        HandOn()
        ucDtl.AddData()
        ' Runs after both controls have loaded, so the session list holds the lines to copy.
        FillTempTables()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
        Action = PageAction.Edit
        HandOn()
        ucMain.EditData()
        ucDtl.EditData()
        FillTempTables()
    End Sub

    Private Sub btnReject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReject.Click
        Action = PageAction.Edit
        DtlPass = True
        HandOn()
        ucDtl.EditDtlPassData()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Dim dt As DataTable = CType(Session(DtlSessionID), DataTable)
        ucMain.aceDataCnt = dt.Rows.Count
        ' The header's count and total come from the session list. Lines of 100 and 250.5 give
        ' 350.5. An empty list sums to DBNull, which & "" makes "", and Val turns it into 0.
        ucMain.aceMoney = Val(dt.Compute("Sum(acnMoney)", "") & "")
        ' Header first, then lines. If either throws, both roll back and the page stays in edit.
        If RunInOneTransaction(Sub(trans)
                                   ucMain.SaveData(trans)
                                   ucDtl.SaveData(trans)
                               End Sub) Then
            Action = PageAction.View
            DtlPass = False
            HandOn()
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        ' Action is not changed, so the page stays in View with the same AceNo.
        RunInOneTransaction(Sub(trans)
                                ucMain.DeleteData(trans)
                                ucDtl.DeleteData(trans)
                            End Sub)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Both controls undo their edits before the page returns to View.
        ucMain.CancelData()
        ucDtl.CancelData()
        Action = PageAction.View
        DtlPass = False
        HandOn()
    End Sub

    ''' <summary>
    ''' Runs the work in one transaction; an error rolls it back and is shown. True when it was committed.
    ''' </summary>
    Private Function RunInOneTransaction(ByVal parWork As Action(Of SqlTransaction)) As Boolean
        Dim cn As SqlConnection = Nothing, cmd As SqlCommand = Nothing, trans As SqlTransaction = Nothing
        ' trans is Nothing, so CheckConnection opens a connection and a transaction and sets all
        ' three through ByRef.
        DBSQLTool.CheckConnection(cmd, trans, cn)
        Try
            parWork(trans)
            trans.Commit()
            Return True
        Catch ex As Exception
            ' After the rollback the caller gets False and keeps its current state.
            trans.Rollback()
            WebMsgBox.Show(ex.Message)
            Return False
        Finally
            ' Runs whether the work committed or failed.
            DBSQLTool.CloseCn(cn, cmd, trans)
        End Try
    End Function

    ''' <summary>
    ''' Leaves the working tables holding exactly the session list's lines, for the line editor.
    ''' </summary>
    Private Sub FillTempTables()
        RunInOneTransaction(Sub(trans)
                                ' All zeros add no key conditions, so every row of both working
                                ' tables is deleted, not just this batch's.
                                actPayeeDtlTemp.RemoveData(DtlTableName, 0, 0, 0, trans.Connection, trans)
                                actPayeeDtlTemp.DeleteSelectData(DtlTableName, 0, 0, 0, trans.Connection, trans)
                                ' A copy, so renaming it below leaves the session table's name as
                                ' it was.
                                Dim dt As DataTable = CType(Session(DtlSessionID), DataTable).Copy
                                For Each strTable As String In {DtlTableName, DtlTableName & "Select"}
                                    dt.TableName = strTable
                                    ' The transaction is passed in, so these inserts join it and
                                    ' do not commit on their own.
                                    DAL.ActPayeeDtl.AutoUpdateDataToDBSrv(dt, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, Nothing, trans.Connection, trans)
                                Next
                            End Sub)
    End Sub

End Class
