' A user control that shows, adds, edits and deletes one payee header record, with each field kept
' in a server control whose ID starts with "ctl_". The host page sets PageParamsBox, PageAction,
' AceYear and AceNo, and then calls AddData, EditData, SaveData, DeleteData or CancelData. On the
' first request it binds the kind dropdown. In PreRender, outside Add and Edit modes, it reloads
' the record from the database and locks the inputs. Saving copies control values into objGridDT
' through SingleData.CollectData, then inserts or updates inside a transaction that the caller
' supplies or that the write method opens itself.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports MyCoreTools.EnumFun

Imports MyDBTools
Imports MyWebTools
Imports MySessionTools
Imports MyWebScriptTools
Imports MyExtensionsTools
Imports MyAutoUpdateDBData
Imports MyAutoDataCollection
Imports MyAutoDataCollection.CollectByAttributes

Imports ToolsFun
Imports MyDateTools

Imports DB.ActPayee.DAT
Imports DB.ActPayee.DAT.DAL

Partial Public Class UCActPayeeMain
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Page_Load reads the "aceKind" entry from this box on the first request, so the host must set
    ''' it before Load.
    ''' </summary>
    Private objCtrlParamsBox As MyCoreTools.ParamsBox
    ''' <summary>
    ''' PreRender reloads from the database only when this is neither Add nor Edit, and SaveData
    ''' uses it to choose between insert and update.
    ''' </summary>
    Private enuCtrPageAction As MyCoreTools.EnumFun.PageAction

    Private intCtrlAceYear As Integer
    Private intCtrlAceNo As Integer
    ''' <summary>
    ''' The AceNo and AceWordNum getters fall back to their controls only while these caches are
    ''' empty: 0 for the number, null or empty for the text.
    ''' </summary>
    Private strCtrlAceWordNum As String
    Private strCtrlAceKind As String


    ''' <summary>
    ''' Holds the collected control values before a database write; SaveGridData and BindGridData
    ''' create it from ActPayeeMain.GetEmptyDT when it is still Nothing.
    ''' </summary>
    Dim objGridDT As DataTable

    Public Property PageParamsBox As MyCoreTools.ParamsBox
        Get
            Return Me.objCtrlParamsBox
        End Get
        Set(value As MyCoreTools.ParamsBox)
            Me.objCtrlParamsBox = value
        End Set
    End Property

    Public Property PageAction As MyCoreTools.EnumFun.PageAction
        Get
            Return Me.enuCtrPageAction
        End Get
        Set(value As MyCoreTools.EnumFun.PageAction)
            Me.enuCtrPageAction = value
        End Set
    End Property
    Public Property AceYear() As Integer
        Get
            Return Me.intCtrlAceYear
        End Get
        Set(ByVal value As Integer)
            Me.intCtrlAceYear = value
        End Set
    End Property
    Public Property AceNo() As Integer
        Get
            ' Zero means "not known yet", so ctl_AceNo is read and cached. After that, the cached
            ' value is returned even if the control changes. The setter updates both the cache and
            ' the control.
            If Me.intCtrlAceNo = 0 Then
                Me.intCtrlAceNo = CType(ObjCtrlTool.GetCtrlVal(Me, "ctl_AceNo").ToString, Integer)
            End If
            Return Me.intCtrlAceNo
        End Get
        Set(ByVal value As Integer)
            Me.intCtrlAceNo = value
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceNo", Me.intCtrlAceNo)
        End Set
    End Property
    Public Property AceWordNum As String
        Get
            If String.IsNullOrEmpty(Me.strCtrlAceWordNum) OrElse Me.strCtrlAceWordNum = "" Then
                Me.strCtrlAceWordNum = CType(ObjCtrlTool.GetCtrlVal(Me, "ctl_AceWordNum"), String)
            End If
            Return Me.strCtrlAceWordNum
        End Get
        Set(ByVal value As String)
            Me.strCtrlAceWordNum = value
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceWordNum", Me.strCtrlAceWordNum)
        End Set
    End Property

    ''' <summary>
    ''' Reading DataSource first collects the current control values into objGridDT, so it returns
    ''' what is on screen, not just what was assigned.
    ''' </summary>
    Public Property DataSource() As DataTable
        Get
            SaveGridData()
            Return objGridDT
        End Get
        Set(ByVal value As DataTable)
            objGridDT = value
        End Set
    End Property


    Public Property AceKind() As String
        Get
            Return Me.strCtrlAceKind
        End Get
        Set(ByVal value As String)
            Me.strCtrlAceKind = value
        End Set
    End Property

    Public Property aceDataCnt() As Integer
        Get
            ' This value is not cached, so each read converts the control's current value.
            Return CType(ObjCtrlTool.GetCtrlVal(Me, "ctl_aceDataCnt"), Integer)
        End Get
        Set(ByVal value As Integer)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_aceDataCnt", value)
        End Set
    End Property

    Public Property aceMoney() As Double
        Get
            ' The control holds formatted text. The getter strips the formatting with
            ' ToMyNumberNonFormat before converting to Double, and the setter formats again with
            ' ToMyNumberFormat.
            Return CType(CType(ObjCtrlTool.GetCtrlVal(Me, "ctl_aceMoney"), String).ToMyNumberNonFormat, Double)
        End Get
        Set(ByVal value As Double)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_aceMoney", value.ToString.ToMyNumberFormat)
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim strPekCode As String

            ' A missing parameter becomes "". In VB, "" = Nothing is True, so the check below then
            ' skips binding and the dropdown stays empty.
            strPekCode = If(PageParamsBox.Item("aceKind") Is Nothing, "", CType(PageParamsBox.Item("aceKind"), String))

            If Not strPekCode = Nothing Then
                ' Single quotes are doubled so the value stays inside the SQL literal: a kind of
                ' O'K is sent as O''K.
                Dim strWhere = " And pekCode='" & Replace(Trim(strPekCode), "'", "''") & "'"
                Dim selAceKind As DataTable = CodActPayeeKind.GetSelectDataForDDL(, , strWhere)
                '绑定数据到下拉框
                DDLTools.BindData(ctl_AceKind, selAceKind)
            End If
            ' Inputs start locked; AddData and EditData unlock them.
            BtnSaveStatus()
        End If
    End Sub


    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        ' Add and Edit skip the reload, so values the user typed survive the postback.
        If Not Me.PageAction = MyCoreTools.EnumFun.PageAction.Add AndAlso
            Not Me.PageAction = MyCoreTools.EnumFun.PageAction.Edit Then

            ' IIf passes -1 in place of an AceNo of 0. When no row comes back, the controls are
            ' cleared instead of filled.
            Dim selMain As DataTable = ActPayeeMain.GetSelectDT(AceYear, IIf(AceNo = 0, -1, AceNo))

            If selMain.Rows.Count = 0 Then
                SingleData.ClearCtrlData(Me, selMain)
            Else
                SingleData.SetDataToCtrl(Me, selMain.Rows(0))
            End If

            BtnSaveStatus()
        End If

    End Sub


    Public Sub BtnAddStatus()
        ' A kind preset through AceKind locks the dropdown in Add mode. An empty string also
        ' compares equal to Nothing here, so it leaves the dropdown open.
        If Not Me.strCtrlAceKind = Nothing Then
            ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceKind", False)
        Else
            ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceKind", True)
        End If

        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceSDate", True)
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceEDate", True)
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceMemo", True)
    End Sub
    Public Sub BtnSaveStatus()
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceKind", False)
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceSDate", False)
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceEDate", False)
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_AceMemo", False)
    End Sub
    Public Sub TxtClear(Optional ByVal parReSetFlag As Boolean = False)

        If parReSetFlag Then
            ' The reset fills year and number from the session's default year. The number comes
            ' from GetDbTableYearInc over actPayeeMain's aceYear and aceNo columns.
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceYear", SessionManager.Default_Year)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceNo", ToolsFun.MsDbFun.GetDbTableYearInc("actPayeeMain", "aceYear", SessionManager.Default_Year, "aceNo", 1, False))

            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceKind", Me.strCtrlAceKind)
            ' The default date range is the first to the last day of the session's default month.
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceSDate", DateTool.GetMonthStarDate(CInt(SessionManager.Default_Year), CInt(SessionManager.Default_Month)))
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceEDate", DateTool.GetMonthLastDate(CInt(SessionManager.Default_Year), CInt(SessionManager.Default_Month)))
        Else
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceYear", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceNo", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceKind", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceSDate", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceEDate", "")
        End If

        ' These fields are cleared whether or not a reset was requested.
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AceWordNum", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AceDataCnt", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AceMoney", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AceMemo", "")
    End Sub
    Public Sub AddData()
        TxtClear(True)

        BtnAddStatus()

        ' Lookup uses the AceYear field and the AceNo property after TxtClear has run. When a row
        ' exists, its acmMemo and acmSubMemo are copied into ctl_AcpMemo and ctl_AcpSubMemo.
        Dim selMain As DataTable = ActPayeeMain.GetSelectDT(AceYear, AceNo)
        If selMain.Rows.Count > 0 Then
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpMemo", selMain.Rows(0)("acmMemo"))
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpSubMemo", selMain.Rows(0)("acmSubMemo"))
        End If

    End Sub

    Public Sub EditData()
        BtnAddStatus()
    End Sub


    Public Sub DeleteData(Optional parTrans As System.Data.SqlClient.SqlTransaction = Nothing)
        UpdateDeleteData(parTrans)
    End Sub


    Public Sub SaveData(Optional ByRef parTrans As System.Data.SqlClient.SqlTransaction = Nothing)
        ' Any result other than "OK" is thrown as the exception message. In modes other than Add
        ' and Edit, nothing is written.
        Dim strChk = CheckAllInputData()

        If strChk = "OK" Then
            If Me.enuCtrPageAction = MyCoreTools.EnumFun.PageAction.Add Then
                Try
                    UpdateAddData(parTrans)
                Catch ex As Exception
                    Throw (ex)
                End Try
            ElseIf Me.enuCtrPageAction = MyCoreTools.EnumFun.PageAction.Edit Then
                Try
                    UpdateEditData(parTrans)
                Catch ex As Exception
                    Throw (ex)
                End Try
            End If
        Else
            Throw New Exception(strChk)
        End If
    End Sub


    Public Sub CancelData()
        BtnSaveStatus()
    End Sub

    Public Sub SaveGridData()

        If objGridDT Is Nothing Then
            objGridDT = GetEmptyDT()
        End If

        ' Control values are mapped into the table by SingleData.CollectData, the reverse of
        ' SetDataToCtrl.
        SingleData.CollectData(Me, objGridDT)

    End Sub

    Public Sub BindGridData()

        If objGridDT Is Nothing Then
            objGridDT = GetEmptyDT()
        End If

        ' A blank row is added so that SetDataToCtrl always has a row 0 to read.
        If objGridDT.Rows.Count = 0 Then
            Dim drNew As DataRow = objGridDT.NewRow
            objGridDT.Rows.Add(drNew)
        End If

        SingleData.SetDataToCtrl(Me, objGridDT.Rows(0))

    End Sub

#Region "Private"
    Private Function GetEmptyDT() As DataTable

        Return ActPayeeMain.GetEmptyDT

    End Function

    Private Function CheckAllInputData() As String

        Dim strChkMsg As String = ""

        ' Only an empty message becomes "OK"; SaveData treats any other text as the failure
        ' reason.
        If strChkMsg = "" Then
            strChkMsg = "OK"
        End If

        Return strChkMsg
    End Function

    Private Sub UpdateAddData(Optional parTrans As System.Data.SqlClient.SqlTransaction = Nothing)

        Dim sqlCn As System.Data.SqlClient.SqlConnection = Nothing
        Dim sqlCmd As SqlClient.SqlCommand = Nothing
        ' When CheckConnection reports a new transaction, this method owns it: it commits, rolls
        ' back and closes. A transaction passed in by the caller is left for the caller to finish.
        Dim isTransNew As Boolean = DBSQLTool.CheckConnection(sqlCmd, parTrans, sqlCn)

        Try
            ' The batch number is fetched on the same connection and transaction, so it rolls back
            ' with the insert. It is written to ctl_AceWordNum before SaveGridData, so the
            ' inserted row carries it.
            Me.ctl_AceWordNum.Text = Global.DB.MixBatch.DAT.MixBatchFun.GetNewMixBatchNo(Me.AceYear, True, sqlCn, parTrans)

            Me.SaveGridData()
            ActPayeeMain.AutoUpdateDataToDBSrv(objGridDT, EnumClass.SqlDMLType.Insert, sqlCmd, sqlCn, parTrans)

            ' The number is checked against the year and record number after the insert, still
            ' inside the transaction.
            Global.DB.MixBatch.DAT.MixBatchFun.ChkAceWordNum(Me.ctl_AceWordNum.Text, Me.AceYear, Me.AceNo, True, True, sqlCn, parTrans)

            If isTransNew Then parTrans.Commit()
        Catch ex As Exception
            If isTransNew Then parTrans.Rollback()
            Throw (ex)
        Finally
            If isTransNew Then DBSQLTool.CloseCn(sqlCn, sqlCmd, parTrans)
        End Try

    End Sub
    Private Sub UpdateDeleteData(Optional parTrans As System.Data.SqlClient.SqlTransaction = Nothing)

        Dim sqlCn As System.Data.SqlClient.SqlConnection = Nothing
        Dim sqlCmd As SqlClient.SqlCommand = Nothing
        Dim isTransNew As Boolean = DBSQLTool.CheckConnection(sqlCmd, parTrans, sqlCn)

        Try
            ' Deletion receives the login user name and this yyyy/MM/dd HH:mm:ss timestamp along
            ' with the record keys.
            Dim strNowTime As String = Now.ToString("yyyy/MM/dd HH:mm:ss")

            ActPayeeMain.DeleteData(Me.AceYear, Me.AceNo, SessionManager.Login_UserName, strNowTime, sqlCmd, sqlCn, parTrans)

            If isTransNew Then parTrans.Commit()
        Catch ex As Exception
            If isTransNew Then parTrans.Rollback()
            Throw (ex)
        Finally
            If isTransNew Then DBSQLTool.CloseCn(sqlCn, sqlCmd, parTrans)
        End Try

    End Sub

    Private Sub UpdateEditData(Optional parTrans As System.Data.SqlClient.SqlTransaction = Nothing)

        Dim sqlCn As System.Data.SqlClient.SqlConnection = Nothing
        Dim sqlCmd As SqlClient.SqlCommand = Nothing
        Dim isTransNew As Boolean = DBSQLTool.CheckConnection(sqlCmd, parTrans, sqlCn)

        Try
            Me.SaveGridData()

            Dim strNowTime As String = Now.ToString("yyyy/MM/dd HH:mm:ss")
            ' Every collected row is stamped with the modifying user and time before the update is
            ' sent.
            For Each dr As DataRow In objGridDT.Rows
                dr("aceModifyUser") = SessionManager.Login_UserName
                dr("aceModifyDTime") = strNowTime
            Next

            ActPayeeMain.AutoUpdateDataToDBSrv(objGridDT, EnumClass.SqlDMLType.Update, sqlCmd, sqlCn, parTrans)

            If isTransNew Then parTrans.Commit()
        Catch ex As Exception
            If isTransNew Then parTrans.Rollback()
            Throw (ex)
        Finally
            If isTransNew Then DBSQLTool.CloseCn(sqlCn, sqlCmd, parTrans)
        End Try

    End Sub


#End Region

End Class
