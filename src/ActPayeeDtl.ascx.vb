' Web user control that lists and edits the detail rows of one payee record, identified by AceYear
' and AceNo. Outside Add and Edit, PreRender reloads the rows from the database on every request
' and binds them. In Add or Edit, AddData, EditData or EditDtlPassData put a working DataTable
' into Session under SessionID. Page_Load then runs SaveGridData on each load, which merges the
' grid's delete, reject-flag and memo inputs into that table, and BindGridData binds the session
' copy. SaveData writes the table to the database: Add inserts it, and Edit deletes the stored
' details and inserts them again.
Imports System.Web.UI.WebControls
Imports MyCoreTools.EnumFun
Imports MyDBTools.DBSQLTool
Imports MyDBTools.DBBaseTool
Imports MyExtensionsTools.ExtenNum
Imports MySessionTools.SessionManager
Imports MyWebTools
Imports MyWebTools.ObjCtrlTool


''' <summary>
''' Callers must set SessionID and PageAction before Load runs, because both Page_Load and
''' BindGridData read the session entry keyed by SessionID.
''' </summary>
Public Class UCActPayeeDtl
    Inherits System.Web.UI.UserControl

#Region "屬性"

    ''' <summary>
    ''' 設定傳入參數
    ''' </summary>
    ''' <remarks></remarks>
    Private objCtrlParamsBox As MyCoreTools.ParamsBox
    Public Property PageParamsBox As MyCoreTools.ParamsBox
        Get
            Return objCtrlParamsBox
        End Get
        Set(ByVal value As MyCoreTools.ParamsBox)
            objCtrlParamsBox = value
        End Set
    End Property

    ''' <summary>
    ''' 設定頁面狀態
    ''' </summary>
    ''' <remarks></remarks>
    Private enuCtrPageAction As MyCoreTools.EnumFun.PageAction
    ''' <summary>
    ''' Add and Edit make the grid bind the session table, run SaveGridData on load and enable the
    ''' row Del and Edit controls; any other value makes PreRender reload from the database.
    ''' </summary>
    Public Property PageAction As MyCoreTools.EnumFun.PageAction
        Get
            Return enuCtrPageAction
        End Get
        Set(ByVal value As MyCoreTools.EnumFun.PageAction)
            enuCtrPageAction = value
        End Set
    End Property

    ''' <summary>
    ''' 撥款年度
    ''' </summary>
    ''' <remarks></remarks>
    Private intCtrlAceYear As Integer
    ''' <summary>
    ''' A value of 0 is replaced by Default_Year in PreRender before the detail query runs.
    ''' </summary>
    Public Property AceYear As Integer
        Get
            Return intCtrlAceYear
        End Get
        Set(ByVal value As Integer)
            intCtrlAceYear = value
        End Set
    End Property

    ''' <summary>
    ''' 撥款序號
    ''' </summary>
    ''' <remarks></remarks>
    Private intCtrlAceNo As Integer
    ''' <summary>
    ''' The getter falls back to the value held in the ctl_AceNo control when the field is 0 and
    ''' caches that value. The setter writes both the field and the control, so a later instance can
    ''' recover the number from the control.
    ''' </summary>
    Public Property AceNo As Integer
        Get
            If intCtrlAceNo = 0 Then
                '頁面上的 intCtrlAceNo 已為0，改抓物件上的值來顯示
                intCtrlAceNo = CType(ObjCtrlTool.GetCtrlVal(Me, "ctl_AceNo"), Integer)
            End If
            Return intCtrlAceNo
        End Get
        Set(ByVal value As Integer)
            intCtrlAceNo = value
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceNo", intCtrlAceNo)
        End Set
    End Property

    Private strCtrlAceWordNum As String

    ''' <summary>
    ''' 要顯示的資料來源
    ''' </summary>
    ''' <remarks></remarks>
    Private objGridDT As DataTable
    ''' <summary>
    ''' Reading this property first runs SaveGridData, so it applies the current grid inputs, runs
    ''' the temp-table deletions and commits them; it can throw.
    ''' </summary>
    Public Property DataSource As DataTable
        Get
            SaveGridData()
            Return objGridDT
        End Get
        Set(ByVal value As DataTable)
            objGridDT = value
        End Set
    End Property

    ''' <summary>
    ''' 受款人類別
    ''' </summary>
    ''' <remarks></remarks>
    Private strCtrlAceKind As String
    Public Property AceKind As String
        Get
            Return strCtrlAceKind
        End Get
        Set(ByVal value As String)
            strCtrlAceKind = value
        End Set
    End Property

    ''' <summary>
    ''' 設定Session ID
    ''' </summary>
    ''' <remarks></remarks>
    Private strCtrlSessionID As String
    ''' <summary>
    ''' This is the key of the Session entry that holds the working table. If it differs between
    ''' requests, SaveGridData and BindGridData see an empty or different table.
    ''' </summary>
    Public WriteOnly Property SessionID As String
        Set(ByVal value As String)
            strCtrlSessionID = value
        End Set
    End Property

    ''' <summary>
    ''' 要顯示資料來源的資料表名稱
    ''' </summary>
    ''' <remarks></remarks>
    Private strCtrlTableName As String
    ''' <summary>
    ''' Falls back to "ZTempActPayeeDtl" when unset or empty; SaveGridData passes this name to the
    ''' temp-table delete calls.
    ''' </summary>
    Public Property TableName As String
        Get
            If strCtrlTableName Is Nothing OrElse _
                strCtrlTableName = "" Then

                Return "ZTempActPayeeDtl"
            End If

            Return strCtrlTableName
        End Get
        Set(ByVal value As String)
            strCtrlTableName = value
        End Set
    End Property

    ''' <summary>
    ''' 是否細目已為受款人類別 = E
    ''' </summary>
    ''' <remarks></remarks>
    Private bolCtrlDtlPass As Boolean = False
    ''' <summary>
    ''' When true, RowDataBound makes the reject flag and memo editable and disables Del on every
    ''' row.
    ''' </summary>
    Public Property DtlPass As Boolean
        Get
            Return bolCtrlDtlPass
        End Get
        Set(ByVal value As Boolean)
            bolCtrlDtlPass = value
        End Set
    End Property

#End Region

#Region "網頁事件"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            '依狀況，設定各按鈕狀態
            BtnSaveStatus()
        End If
        ' Keeps objGridDT non-null on a first load before any data has been fetched.
        If objGridDT Is Nothing Then
            objGridDT = GetEmptyDT()
        End If
        ' Pulls this postback's grid edits into the session table so that later code sees checked
        ' deletions and reject changes.
        If PageAction = PageAction.Add OrElse _
           PageAction = PageAction.Edit Then
            'Save Grid 上的資料至 objGridDT
            SaveGridData()
        End If
    End Sub

    ''' <summary>
    ''' Outside Add and Edit the grid always shows fresh database rows, and any session edits are
    ''' ignored.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        If PageAction <> MyCoreTools.EnumFun.PageAction.Add AndAlso _
            PageAction <> MyCoreTools.EnumFun.PageAction.Edit Then

            If AceYear = 0 Then
                AceYear = Default_Year
            End If

            ' An AceNo of 0 is sent as -1, and rows are ordered by acdNo.
            objGridDT = DB.ActPayee.DAT.DAL.ActPayeeDtl.GetSelectDT(AceYear, IIf(AceNo = 0, -1, AceNo), 0, , , " acdNo ")
        End If
        BindGridData()
    End Sub

#End Region

#Region "頁面功能"

    ''' <summary>
    ''' 表單輸入欄位是否有效
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>判斷當時的 PageAction 顯示</remarks>
    Private Function GetCtrlEnabled() As Boolean
        If PageAction = PageAction.Add OrElse _
           PageAction = PageAction.Edit Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 儲存 Grid 資料至 objGridDT
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveGridDataV1()
        ' Applies only the checked Del and reject-flag rows to the session table, in memory, with
        ' no database work. A flagged row gets "1" and the memo text.
        If objGridDT Is Nothing Then
            objGridDT = GetEmptyDT()
        End If

        objGridDT.Clear()

        objGridDT = CType(Session(strCtrlSessionID), DataTable)

        Dim intCtrlAceYear As Integer
        Dim intCtrlAceNo As Integer
        Dim intCtrlAcdNo As Integer
        Dim intCtrlRow As Integer = -1
        For Each rowData As GridViewRow In GV_actPayeeDtl.Rows
            intCtrlRow = -1
            If GetCtrlVal(rowData, "ctl_Del") = True Then
                'Grid 刪除
                intCtrlAceYear = ToMyInteger(GetCtrlVal(rowData, "ctl_AceYear").ToString)
                intCtrlAceNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AceNo").ToString)
                intCtrlAcdNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AcdNo").ToString)

                ' DataView.Find needs Sort to list exactly the three key columns in the order of
                ' the search array; it returns the row's index in the sorted view, or -1. For
                ' example, keys {AceYear, AceNo, 2} locate detail 2 of the record.
                objGridDT.DefaultView.Sort = "aceYear, aceNo, acdNo"
                intCtrlRow = objGridDT.DefaultView.Find(New Object() {intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo})
                If intCtrlRow > -1 Then
                    ' Delete followed by AcceptChanges removes the row from the table at once, so
                    ' it vanishes from later binds.
                    objGridDT.DefaultView.Item(intCtrlRow).Delete()
                    objGridDT.AcceptChanges()
                End If

            ElseIf GetCtrlVal(rowData, "ctl_AcnRejectFlag") = True Then

                intCtrlAceYear = ToMyInteger(GetCtrlVal(rowData, "ctl_AceYear").ToString)
                intCtrlAceNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AceNo").ToString)
                intCtrlAcdNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AcdNo").ToString)

                Dim strCtrlAcnRejectMemo As String = CType(GetCtrlVal(rowData, "ctl_AcnRejectMemo"), String)

                objGridDT.DefaultView.Sort = "aceYear, aceNo, acdNo"
                intCtrlRow = objGridDT.DefaultView.Find(New Object() {intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo})
                If intCtrlRow > -1 Then
                    objGridDT.DefaultView.Item(intCtrlRow).Item("acnRejectFlag") = "1"
                    objGridDT.DefaultView.Item(intCtrlRow).Item("acnRejectMemo") = strCtrlAcnRejectMemo
                    objGridDT.AcceptChanges()
                End If
            End If
        Next

        Session(strCtrlSessionID) = objGridDT

    End Sub

    ''' <summary>
    ''' Merges the grid's postback inputs into the session table and removes deleted details from
    ''' the temp table. Rows marked Del are deleted from the table and from TableName. Every other
    ''' row gets its reject checkbox and memo copied into the matching table row. The table goes
    ''' back to Session and is committed as one unit.
    ''' </summary>
    Public Sub SaveGridData()
        '將變更後的 DataSource 傳來
        objGridDT = CType(Session(strCtrlSessionID), DataTable)

        '防止第一次載入時為空值
        If objGridDT Is Nothing Then
            objGridDT = GetEmptyDT()
        End If

        Dim intCtrlAceYear As Integer
        Dim intCtrlAceNo As Integer
        Dim intCtrlAcdNo As Integer
        Dim intCtrlRow As Integer = -1

        Dim cn As SqlClient.SqlConnection
        Dim sTrans As SqlClient.SqlTransaction
        Dim cmd As SqlClient.SqlCommand
        ' cnFlag records whether CheckConnection opened the connection here; only then does
        ' Finally close it.
        Dim cnFlag As Boolean = CheckConnection(cmd, sTrans, cn)

        Try
            For Each rowData As GridViewRow In GV_actPayeeDtl.Rows
                intCtrlRow = -1
                If GetCtrlVal(rowData, "ctl_Del") = True Then
                    'Grid 刪除
                    intCtrlAceYear = ToMyInteger(GetCtrlVal(rowData, "ctl_AceYear").ToString)
                    intCtrlAceNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AceNo").ToString)
                    intCtrlAcdNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AcdNo").ToString)

                    ' Sort is reset inside the loop before each Find. When no matching row is
                    ' found (-1), only the two database removals run.
                    objGridDT.DefaultView.Sort = "aceYear, aceNo, acdNo"
                    intCtrlRow = objGridDT.DefaultView.Find(New Object() {intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo})
                    If intCtrlRow > -1 Then
                        objGridDT.DefaultView.Item(intCtrlRow).Delete()
                    End If

                    ' Both temp-table removals use the same key and transaction, so they succeed
                    ' or roll back together with the rest of the loop.
                    DB.ActPayee.DAT.actPayeeDtlTemp.RemoveData(TableName, intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo, cn, sTrans)
                    DB.ActPayee.DAT.actPayeeDtlTemp.DeleteSelectData(TableName, intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo, cn, sTrans)

                Else
                    Dim ctlRejectFlag As CheckBox = CType(ObjCtrlTool.FindCtrl(rowData, "ctl_AcnRejectFlag"), CheckBox)
                    intCtrlAceYear = ToMyInteger(GetCtrlVal(rowData, "ctl_AceYear").ToString)
                    intCtrlAceNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AceNo").ToString)
                    intCtrlAcdNo = ToMyInteger(GetCtrlVal(rowData, "ctl_AcdNo").ToString)

                    Dim strCtrlAcnRejectMemo As String = CType(GetCtrlVal(rowData, "ctl_AcnRejectMemo"), String)

                    objGridDT.DefaultView.Sort = "aceYear, aceNo, acdNo"
                    intCtrlRow = objGridDT.DefaultView.Find(New Object() {intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo})
                    If intCtrlRow > -1 Then
                        ' The checkbox state is turned into the stored string form by
                        ' ToMyBooleanToString, so unchecking a row clears a flag that was set
                        ' earlier.
                        objGridDT.DefaultView.Item(intCtrlRow).Item("acnRejectFlag") = MyExtensionsTools.ExtenBoolean.ToMyBooleanToString(ctlRejectFlag.Checked.ToString)
                        objGridDT.DefaultView.Item(intCtrlRow).Item("acnRejectMemo") = strCtrlAcnRejectMemo
                    End If
                End If
            Next

            ' Session holds a reference to the same table object, so the RejectChanges in the
            ' catch block also reverts the stored copy.
            Session(strCtrlSessionID) = objGridDT

            ' Commit comes before AcceptChanges, so row states only become final once the database
            ' work has succeeded. On failure the catch rolls back, undoes the row edits and
            ' rethrows, so callers get the pre-edit table and the error.
            sTrans.Commit()

            objGridDT.AcceptChanges()

        Catch ex As Exception
            objGridDT.RejectChanges()
            sTrans.Rollback()
            Throw ex
        Finally
            If cnFlag = True Then CloseCn(cn, cmd, sTrans)
        End Try

    End Sub

    ''' <summary>
    ''' Binds the grid and then calls EmptyGridShowHeader.
    ''' </summary>
    Public Sub BindGridData()
        With GV_actPayeeDtl
            If PageAction = PageAction.Add OrElse _
               PageAction = PageAction.Edit Then

                ' In Add and Edit the grid binds the session table, not objGridDT. If the session
                ' entry is empty, EmptyGridShowHeader still keeps the header visible.
                .DataSource = Session(strCtrlSessionID)

            Else
                ' Outside Add and Edit this is the table that PreRender just loaded from the
                ' database.
                .DataSource = objGridDT
            End If

            .DataBind()
        End With
        '顯示空資料的列數
        MyWebTools.GridViewTool.EmptyGridShowHeader(GV_actPayeeDtl)
    End Sub

    ''' <summary>
    ''' 取得空資料表格
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetEmptyDT() As DataTable
        ' Gives the detail table schema with no rows. It is the fallback when neither a loaded
        ' table nor a session entry exists.
        Return DB.ActPayee.DAT.DAL.ActPayeeDtl.GetEmptyDT()
    End Function

    ''' <summary>
    ''' Runs for every bound row, and each control is looked up by name, so rows without that
    ''' control are left as they are.
    ''' </summary>
    Private Sub GV_actPayeeDtl_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GV_actPayeeDtl.RowDataBound
        If bolCtrlDtlPass Then
            '細目已為 E 時，則退件原因可輸入
            ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_acnRejectFlag", True)
            ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_acnRejectMemo", True)
            ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_Del", False)
        Else
            '設定Grid上，是否為唯讀狀態
            ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_Del", GetCtrlEnabled)
            ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_Edit", GetCtrlEnabled)
            ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_acnRejectFlag", False)
            ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_acnRejectMemo", False)
        End If
    End Sub
#End Region

#Region "按鈕功能"

    ''' <summary>
    ''' 按鈕狀態 - 新增
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BtnAddStatus()

    End Sub

    ''' <summary>
    ''' 按鈕狀態 - 儲存
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BtnSaveStatus()

    End Sub


    ''' <summary>
    ''' 清空所有欄位值
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TxtClear(Optional parReSetFlag As Boolean = False)


    End Sub

    ''' <summary>
    ''' 按鈕 - 新增
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddData()
        ' The extra " And 1=2" condition can never be true, so the query returns the detail schema
        ' with no rows. Add therefore starts from an empty session table.
        TxtClear(True)
        '取得空資料表
        objGridDT = DB.ActPayee.DAT.DAL.ActPayeeDtl.GetSelectDT(AceYear, IIf(AceNo = 0, -1, AceNo), 0, , " And 1=2")

        Session(strCtrlSessionID) = objGridDT

        BtnAddStatus()
    End Sub

    ''' <summary>
    ''' 按鈕 - 修改
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EditData()
        '取得資料
        objGridDT = DB.ActPayee.DAT.DAL.ActPayeeDtl.GetSelectDT(AceYear, IIf(AceNo = 0, -1, AceNo))

        ' Edit starts from the stored detail rows, which later postbacks change through
        ' SaveGridData.
        Session(strCtrlSessionID) = objGridDT

        BtnAddStatus()
    End Sub

    ''' <summary>
    ''' 按鈕 - 刪除
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteData(Optional parTrans As SqlClient.SqlTransaction = Nothing)

        '刪除資料
        UpdateDeleteData(parTrans)

    End Sub

    ''' <summary>
    ''' 儲存資料
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveData(Optional ByRef parTrans As SqlClient.SqlTransaction = Nothing)

        ' Only the exact string "OK" counts as valid; any other text is thrown as the exception
        ' message.
        Dim strCtrlMsg As String = CheckAllInputData()

        If strCtrlMsg = "OK" Then
            '檢查是否為新增或修改
            If enuCtrPageAction = MyCoreTools.EnumFun.PageAction.Add Then
                'Add
                Try
                    '更新資料
                    UpdateAddData(parTrans)

                Catch ex As Exception
                    Throw ex
                End Try

            ElseIf enuCtrPageAction = MyCoreTools.EnumFun.PageAction.Edit Then
                'Edit
                Try
                    '更新資料
                    UpdateEditData(parTrans)

                Catch ex As Exception
                    Throw ex
                End Try
            End If
        Else
            '資料檢查有誤，顯示提示視窗
            Throw New Exception(strCtrlMsg)
        End If
    End Sub

    ''' <summary>
    ''' 按鈕 - 取消
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelData()
        '變更 頁面狀態 為顯示檢視
        BtnSaveStatus()
        ' After this, PreRender takes the non-edit branch and reloads the grid from the database,
        ' which drops unsaved session edits from the display.
        PageAction = MyCoreTools.EnumFun.PageAction.View
    End Sub

    ''' <summary>
    ''' 按鈕：細目為 E - 修改
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EditDtlPassData()
        '取得資料
        objGridDT = DB.ActPayee.DAT.DAL.ActPayeeDtl.GetSelectDT(AceYear, IIf(AceNo = 0, -1, AceNo))

        ' Loads the same data as EditData but leaves the button state alone. Use it together with
        ' DtlPass so that only reject inputs are editable.
        Session(strCtrlSessionID) = objGridDT
    End Sub

#End Region

#Region "資料處理"

    ''' <summary>
    ''' 檢查所有欄位輸入狀況
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CheckAllInputData() As String
        ' Starts empty and becomes "OK" when no check has set a message.
        Dim strMsg As String = ""

        If strMsg = "" Then strMsg = "OK"

        CheckAllInputData = strMsg
    End Function

    ''' <summary>
    ''' 新增資料處理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateAddData(Optional parTrans As SqlClient.SqlTransaction = Nothing)
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        ' Commit, rollback and close happen only when cnFlag is set, so a transaction supplied by
        ' the caller is left for the caller to finish.
        Dim cnFlag As Boolean = CheckConnection(cmd, parTrans, cn)
        ' The table's TableName is set to the DAL table name before AutoUpdateDataToDBSrv is
        ' called.
        objGridDT.TableName = DB.ActPayee.DAT.DAL.ActPayeeDtl.TableName
        Try
            ' The whole objGridDT is passed with the Insert DML type, so a table loaded by
            ' EditData is inserted again after UpdateDeleteData has cleared the stored rows.
            DB.ActPayee.DAT.DAL.ActPayeeDtl.AutoUpdateDataToDBSrv(objGridDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, cmd, cn, parTrans)

            If cnFlag = True Then parTrans.Commit()
        Catch ex As Exception
            If cnFlag = True Then parTrans.Rollback()
            Throw ex
        Finally
            If cnFlag = True Then CloseCn(cn, cmd, parTrans)
        End Try
    End Sub

    ''' <summary>
    ''' 刪除資料處理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateDeleteData(Optional parTrans As SqlClient.SqlTransaction = Nothing)

        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim cnFlag As Boolean = CheckConnection(cmd, parTrans, cn)

        Try
            ' Deletes by AceYear and AceNo only, so every stored detail of the record goes, not
            ' just the rows removed in the grid.
            DB.ActPayee.DAT.DAL.ActPayeeDtl.DeleteData(AceYear, AceNo, cmd, cn, parTrans)
            If cnFlag = True Then parTrans.Commit()

        Catch ex As Exception
            If cnFlag = True Then parTrans.Rollback()
            Throw ex
        Finally
            If cnFlag = True Then CloseCn(cn, cmd, parTrans)
        End Try

    End Sub

    ''' <summary>
    ''' 更新資料處理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateEditData(Optional parTrans As SqlClient.SqlTransaction = Nothing)
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim cnFlag As Boolean = CheckConnection(cmd, parTrans, cn)

        ' Replaces the stored details by deleting and then inserting. Both steps get the same
        ' parTrans, so when this call owns the transaction (cnFlag), the delete and insert commit
        ' or roll back together.
        Try
            '刪除資料處理
            UpdateDeleteData(parTrans)

            '新增資料處理
            UpdateAddData(parTrans)

            If cnFlag = True Then parTrans.Commit()
        Catch ex As Exception
            If cnFlag = True Then parTrans.Rollback()

            Throw ex
        Finally
            If cnFlag = True Then CloseCn(cn, cmd, parTrans)
        End Try

    End Sub

#End Region

End Class
