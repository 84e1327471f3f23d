' Edits one payee-detail record through a form of dropdowns and text fields. The working copy is
' row 0 of a DataTable, and a list of sibling rows sits in a Session slot named by SessionID. On
' first load it fills the department, plan, outlay, person-kind and pay-kind lists; when a session
' key and a non-zero AcdNo are present, it copies the matching session row into the controls. Plan
' and outlay selections carry year:code values, which SaveGridData, TxtClear and
' SaveActPayeeDtlDataV1 split back into separate year, code and name columns. SaveActPayeeDtlData
' numbers new rows, writes row 0 to the database as an add or update depending on PageAction, and
' reloads the session list; callers set SessionID, PageAction and the key properties before Load
' so the edit branch can find its row.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports MyCoreTools
Imports MyDBTools
Imports MyWebTools
Imports MyWebTools.ObjCtrlTool
Imports MyWebScriptTools
Imports MySessionTools
Imports MyAutoDataCollection
Imports MyAutoDataCollection.CollectByAttributes.SingleData
Imports MyAutoUpdateDBData
Imports MyExtensionsTools
Imports MyCoreTools.EnumFun

Partial Public Class UCActPayeeDtlEdit
    Inherits System.Web.UI.UserControl


#Region "參數匣 及其 相關控制操作"
    ''' <summary>
    ''' Turns a comma-separated app setting into an extra SQL filter of prefix matches on
    ''' parFieldName joined with Or. Each term is trimmed, so a setting of "01, 02" with field
    ''' A.plnPlanCode gives " And (A.plnPlanCode Like '01%' Or A.plnPlanCode Like '02%')". A missing
    ''' or empty setting yields an empty string, so callers can append the result without checking
    ''' it.
    ''' </summary>
    Private Function GetAppSettingToSqlTxt(parAppSettingName As String, parFieldName As String) As String
        Dim appSettingValue As String = ConfigTool.GetAppSettingVal(parAppSettingName)
        Dim aryTerms() As String
        Dim sqlTxtTerms As String = ""

        If appSettingValue <> Nothing Then
            aryTerms = appSettingValue.Split(",")
            For i As Integer = 0 To UBound(aryTerms)
                ' VB compares Nothing equal to an empty string here, so the separator is skipped
                ' only before the first term.
                If sqlTxtTerms <> Nothing Then
                    sqlTxtTerms += " Or "
                End If
                sqlTxtTerms += parFieldName + " Like '" + Trim(aryTerms(i)) + "%'"
            Next
        End If

        ' The leading And lets the result follow an existing condition in the caller's where
        ' clause.
        If sqlTxtTerms <> Nothing Then
            sqlTxtTerms = " And (" + sqlTxtTerms + ")"
        End If

        Return sqlTxtTerms
    End Function


    Private objCtrlParamsBox As ParamsBox
    ''' <summary>
    ''' 參數匣。這是傳入自製的參數匣（其中存放傳入參數之值）
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PageParamsBox() As ParamsBox
        Get
            Return objCtrlParamsBox
        End Get
        Set(ByVal value As ParamsBox)
            objCtrlParamsBox = value
        End Set
    End Property
    Private enuCtrPageAction As PageAction
    ''' <summary>
    ''' Decides between insert and update in SaveActPayeeDtlData, enables the new-number step for
    ''' Add, and hides save-and-add in Edit.
    ''' </summary>
    Public Property PageAction() As PageAction
        Get
            Return enuCtrPageAction
        End Get
        Set(ByVal value As PageAction)
            enuCtrPageAction = value
        End Set
    End Property

    Private intCtrlAceYear As Integer
    Public Property AceYear() As Integer
        Get
            ' The control is read on every get, so the property follows the posted form rather
            ' than the last assigned value; a blank or zero entry falls back to the session's
            ' default year. The result is also cached in the backing field, which Page_Load and
            ' the save routines read directly.
            intCtrlAceYear = ((ObjCtrlTool.GetCtrlVal(Me, "ctl_AceYear").ToString).ToMyInteger)

            If intCtrlAceYear = 0 Then
                intCtrlAceYear = SessionManager.Default_Year
            End If
            Return intCtrlAceYear
        End Get
        Set(ByVal value As Integer)
            intCtrlAceYear = value
            ' Writing the control as well as the field makes later gets, which read the control,
            ' return the new value.
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceYear", value)
        End Set
    End Property

    Private intCtrlAceNo As Integer
    Public Property AceNo() As Integer
        Get
            intCtrlAceNo = ((ObjCtrlTool.GetCtrlVal(Me, "ctl_AceNo").ToString).ToMyInteger)

            If intCtrlAceNo = 0 Then
                intCtrlAceNo = ObjCtrlTool.GetCtrlVal(Me, "ctl_AceNo")
            End If
            Return intCtrlAceNo
        End Get
        Set(ByVal value As Integer)
            intCtrlAceNo = value
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AceNo", intCtrlAceNo)
        End Set
    End Property
    Private intCtrlAcdNo As Integer
    Public Property AcdNo() As Integer
        Get
            ' Zero means the detail row has no number yet; Page_Load skips the edit branch and
            ' SaveActPayeeDtlDataV1 creates a row in that case.
            intCtrlAcdNo = ((ObjCtrlTool.GetCtrlVal(Me, "ctl_AcdNo").ToString).ToMyInteger)

            If intCtrlAcdNo = 0 Then
                intCtrlAcdNo = ObjCtrlTool.GetCtrlVal(Me, "ctl_AcdNo")
            End If
            Return intCtrlAcdNo
        End Get
        Set(ByVal value As Integer)
            intCtrlAcdNo = value
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcdNo", intCtrlAcdNo)
        End Set
    End Property
    Private strCtrlAceWordNum As String
    Private strCtrlAceKind As String
#End Region

    Private objGridDT As Data.DataTable
    ''' <summary>
    ''' Reading first collects the current control values into row 0 via SaveGridData, so the caller
    ''' gets what is on screen; setting only replaces the table, and the controls change only when
    ''' BindGridData runs.
    ''' </summary>
    Public Property DataSource() As Data.DataTable
        Get
            SaveGridData()
            Return objGridDT
        End Get
        Set(ByVal value As Data.DataTable)
            objGridDT = value
        End Set
    End Property

    Private strCtrlSessionID As String
    ''' <summary>
    ''' Key of the Session slot holding the list DataTable shared with the hosting page; Page_Load,
    ''' SaveActPayeeDtlData and SaveActPayeeDtlDataV1 read and replace that slot.
    ''' </summary>
    Public WriteOnly Property SessionID() As String
        Set(ByVal value As String)
            strCtrlSessionID = value
        End Set
    End Property

    Private strCtrlTableName As String
    Public Property TableName() As String
        Get
            ' Appending an empty string treats Nothing and empty alike, so either gets the default
            ' name.
            If (strCtrlTableName & "") = "" Then
                strCtrlTableName = "ZTempActPayeeDtl"
            End If

            Return strCtrlTableName
        End Get
        Set(ByVal value As String)
            strCtrlTableName = value
        End Set
    End Property


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Lists are bound only on the first request, so a postback does not rebind them and
        ' discard the user's selection.
        If IsPostBack = False Then
            Dim stopDate As String = DB.BaseSql.DAT.BaseFun.GetBasicDataStopDate(SessionManager.Default_Year, SessionManager.Default_Month)
            Dim dt As Data.DataTable
            Dim selectField As String
            Dim sqlTxtTerms As String

            BL.SetDLLData.Biz.codDepartName.LoadDDLDepName(ctl_AcnDepCode, True)


            ''業務計畫
            sqlTxtTerms = GetAppSettingToSqlTxt("ActPayeePlanTerms", "A.plnPlanCode")

            ' Plans are limited to categories of at least two characters ending in 2 (in LIKE, _
            ' matches one character), plus any configured plan prefixes; the stop date for the
            ' default year and month goes to both plan and outlay queries.
            dt = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanDT(Nothing,
                       SessionManager.Default_Year, Nothing, Nothing, stopDate,
                       Nothing, ":", False, 1,
                       " A.plnCategory Like '%_2'" & sqlTxtTerms, Nothing, False, False)
            DDLTools.BindData(ctl_AcvPlanCode, dt, "......", Nothing, False, False)

            ''用途別科目
            sqlTxtTerms = GetAppSettingToSqlTxt("ActPayeeOulTerms", "oulOutlayCode")
            ' Each outlay item's value is code version and code joined by a colon, e.g. 1:5010,
            ' and its text is the code, three spaces and the name; BindGridData and the save
            ' routines rely on both shapes.
            selectField = " DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " _
                        & "A.oulOutlayCode+ '   '+ A.oulOutlayName as Name "

            dt = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT(selectField,
                                SessionManager.Default_Year, Nothing, Nothing,
                                Nothing, stopDate, Nothing, ":", False, 1, sqlTxtTerms, Nothing)
            DDLTools.BindData(ctl_AcvOutlayCode, dt, "......", Nothing, False, False)

            ''人員種類
            sqlTxtTerms = ConfigTool.GetAppSettingVal("acnSubKindWhereSql")

            dt = DB.ActPayee.DAT.DAL.CodActPayeeKind.GetSelectDataForDDL(Nothing, Nothing, sqlTxtTerms, Nothing, Nothing, Nothing, Nothing, Nothing)
            DDLTools.BindData(ctl_AcnSubKind, dt, "......", Nothing, False, False)

            ''付款對象種類
            BL.SetDLLData.Biz.basPayKindName.LoadDDLPayKind(ctl_AcnPayKind, True)


            ''編輯狀態中，使用已存入函數變數的資料
            If strCtrlSessionID <> Nothing AndAlso AcdNo > 0 Then
                ' Edit mode: sorting by the three-part key lets DefaultView.Find locate the row,
                ' and Find returns -1 when the key is absent. The AcdNo read in the condition has
                ' just refreshed intCtrlAcdNo, while intCtrlAceYear and intCtrlAceNo hold whatever
                ' was last assigned or read through their properties.
                Dim idx As Integer = -1
                dt = Session(strCtrlSessionID)
                dt.DefaultView.Sort = "aceYear, aceNo, acdNo"
                idx = dt.DefaultView.Find(New Object() {intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo})

                Dim ldr As Data.DataRow = dt.DefaultView.Item(idx).Row
                Dim lstr As String
                SetDataToCtrl(Me, ldr)

                lstr = ""
                ' Appending an empty string turns DBNull into an empty string, so a row without a
                ' plan leaves the dropdown empty; otherwise the year:code key is rebuilt, e.g.
                ' year 102 and plan A1 give 102:A1.
                If ldr("acvPlanCode") & "" <> Nothing Then
                    lstr = ldr("acvOutlayYear") & ":" & ldr("acvPlanCode")
                End If
                SetCtrlVal(Me, "ctl_AcvPlanCode", lstr)


                lstr = ""
                If ldr("acvOutlayCode") & "" <> "" Then
                    lstr = ldr("acvOutlayYear") & ":" & ldr("acvOutlayCode")
                End If
                SetCtrlVal(Me, "ctl_AcvOutlayCode", lstr)

            End If

            ' Save-and-add applies only to new rows, so it is hidden while editing.
            If PageAction = PageAction.Edit Then
                BtnSaveAndAdd.Visible = False
            End If

        End If

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender


    End Sub

    ''' <summary>
    ''' 專為版頭的[新增]按鈕當下設定本User Control專用，如何也無關欄位之狀態用。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BtnAddStatus()

    End Sub

    ''' <summary>
    ''' 專為版頭的[存檔]按鈕當下設定本User Control專用，如關聯欄位之狀態。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BtnSaveStatus()

    End Sub

    ''20130708
    Public Sub TxtClear()


        ' Reseeds the form after save-and-add. A fresh one-row table keeps the header keys,
        ' department, plan, outlay, person kind and memo from the current entry and leaves acdNo
        ' and the other columns unset, then BindGridData pushes that row back into the controls.
        objGridDT = GetEmptyDT()
        Dim dr As Data.DataRow = objGridDT.NewRow

        dr("aceYear") = intCtrlAceYear
        dr("aceNo") = intCtrlAceNo
        dr("acnDepCode") = GetCtrlVal(Me, "ctl_AcnDepCode")

        Dim lacvOutlayYear As String = ""
        Dim lacvPlanCode As String = ""
        Dim lacvOutlayCode As String = ""
        Dim lacvPlanName As String = ""
        Dim lacvOutlayName As String = ""

        ' The plan value splits at the colon into year and code; a value without a colon is kept
        ' whole and leaves the year blank.
        Dim Ddl As DropDownList = CType(FindCtrl(Me, "ctl_AcvPlanCode"), DropDownList)
        If Ddl Is Nothing = False Then
            lacvPlanCode = Ddl.SelectedValue
            If lacvPlanCode.IndexOf(":") >= 0 Then
                lacvOutlayYear = lacvPlanCode.Split(":")(0)
                lacvPlanCode = lacvPlanCode.Split(":")(1)
            End If
            lacvPlanName = Ddl.SelectedItem.Text
        End If

        Ddl = CType(FindCtrl(Me, "ctl_AcvOutlayCode"), DropDownList)
        If Ddl Is Nothing = False Then
            lacvOutlayCode = Ddl.SelectedValue
            ' When both lists have a year, the outlay year overwrites the plan year: plan 101:A1
            ' with outlay 102:5010 stores year 102.
            If lacvOutlayCode.IndexOf(":") >= 0 Then
                lacvOutlayYear = lacvOutlayCode.Split(":")(0)
                lacvOutlayCode = lacvOutlayCode.Split(":")(1)
            End If

            ' The outlay name is taken only for a non-blank code, while the plan name is always
            ' read and later blanked by the IIf when its code is empty.
            If Trim(lacvOutlayCode) <> Nothing Then
                lacvOutlayName = Ddl.SelectedItem.Text
            End If
        End If

        Ddl = CType(FindCtrl(Me, "ctl_AcnSubKind"), DropDownList)
        If Ddl Is Nothing = False Then
            dr("acnSubKind") = Ddl.SelectedValue
            dr("acnSubKindName") = Ddl.SelectedItem.Text
        End If

        ' Val of an empty string is 0, which equals Nothing for a number, so a missing year falls
        ' back to the session default, while "102" stays 102.
        dr("acvOutlayYear") = IIf(Val(lacvOutlayYear & "") = Nothing, _
                                  SessionManager.Default_Year, _
                                  lacvOutlayYear)
        dr("acvPlanCode") = lacvPlanCode
        dr("acvOutlayCode") = lacvOutlayCode
        dr("acvPlanName") = IIf((lacvPlanCode & "") <> "", _
                                lacvPlanName, "")
        dr("acvOutlayName") = IIf((lacvOutlayCode & "") <> "", _
                                lacvOutlayName, "")
        dr("acnMemo") = GetCtrlVal(Me, "ctl_AcnMemo")

        objGridDT.Rows.Add(dr)

        BindGridData()
    End Sub

    ''' <summary>
    ''' 專為版頭的[新增]按鈕當下相關設定。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddData()

    End Sub

    ''' <summary>
    ''' 專為版頭的[編輯]按鈕當下相關設定。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EditData()

    End Sub

    ''' <summary>
    ''' 專為版頭的[刪除]按鈕當下相關設定。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteData(Optional ByVal parTrans As SqlTransaction = Nothing)


    End Sub


    ''' <summary>
    ''' 專為版頭的[存檔]按鈕當下相關設定。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveData(Optional ByRef parTrans As SqlTransaction = Nothing)


    End Sub

    ''' <summary>
    ''' 專為版頭的[取消]按鈕當下相關設定。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelData()

        BtnSaveStatus()

    End Sub


    ''' <summary>
    ''' CollectData first fills the table from the controls. Row 0's plan, outlay and person-kind
    ''' columns are then rewritten from the dropdowns, because their posted values are year:code
    ''' pairs and their names come from item text. Only row 0 is touched, an empty table after
    ''' CollectData is left as it is, and a null table is first replaced by an empty one with the
    ''' detail schema.
    ''' </summary>
    Public Sub SaveGridData()
        If objGridDT Is Nothing Then
            objGridDT = GetEmptyDT()
        End If

        CollectData(Me, objGridDT)


        Dim lacvOutlayYear As String = ""
        Dim lacvPlanCode As String = ""
        Dim lacvOutlayCode As String = ""
        Dim lacvPlanName As String = ""
        Dim lacvOutlayName As String = ""

        If objGridDT.Rows.Count > 0 Then
            Dim Ddl As DropDownList = CType( _
                                FindCtrl(Me, "ctl_AcvPlanCode"), DropDownList)
            If Ddl Is Nothing = False Then
                lacvPlanCode = Ddl.SelectedValue
                If lacvPlanCode.IndexOf(":") >= 0 Then
                    lacvOutlayYear = lacvPlanCode.Split(":")(0)
                    lacvPlanCode = lacvPlanCode.Split(":")(1)
                End If
                lacvPlanName = Ddl.SelectedItem.Text
            End If

            Ddl = CType(FindCtrl(Me, "ctl_AcvOutlayCode"), DropDownList)
            If Ddl Is Nothing = False Then
                lacvOutlayCode = Ddl.SelectedValue
                If lacvOutlayCode.IndexOf(":") >= 0 Then
                    lacvOutlayYear = lacvOutlayCode.Split(":")(0)
                    lacvOutlayCode = lacvOutlayCode.Split(":")(1)
                End If

                If Trim(lacvOutlayCode) <> Nothing Then
                    lacvOutlayName = Ddl.SelectedItem.Text
                End If
            End If

            Ddl = CType(FindCtrl(Me, "ctl_AcnSubKind"), DropDownList)
            If Ddl Is Nothing = False Then
                objGridDT.Rows(0).Item("acnSubKind") = Ddl.SelectedValue
                objGridDT.Rows(0).Item("acnSubKindName") = Ddl.SelectedItem.Text
            End If

            ' Same year defaulting and name blanking rules as in TxtClear.
            objGridDT.Rows(0).Item("acvOutlayYear") = IIf(Val(lacvOutlayYear & "") = Nothing, _
                                                      SessionManager.Default_Year, _
                                                      lacvOutlayYear)
            objGridDT.Rows(0).Item("acvPlanCode") = lacvPlanCode
            objGridDT.Rows(0).Item("acvOutlayCode") = lacvOutlayCode
            objGridDT.Rows(0).Item("acvPlanName") = IIf((lacvPlanCode & "") <> "", _
                                                       lacvPlanName, "")
            objGridDT.Rows(0).Item("acvOutlayName") = IIf((lacvOutlayCode & "") <> "", _
                                                       lacvOutlayName, "")
        End If

    End Sub


    ''' <summary>
    ''' Shows row 0 in the controls, first adding a blank row so SetDataToCtrl always has one. The
    ''' plan and outlay dropdowns are then set to year:code keys rebuilt from the separate columns,
    ''' or to empty when the code is blank.
    ''' </summary>
    Public Sub BindGridData()
        If objGridDT Is Nothing Then
            objGridDT = GetEmptyDT()
        End If

        If objGridDT.Rows.Count = 0 Then
            Dim dr As Data.DataRow = objGridDT.NewRow
            objGridDT.Rows.Add(dr)
        End If

        SetDataToCtrl(Me, objGridDT.Rows(0))

        Dim lstr As String = ""
        If objGridDT.Rows(0).Item("acvPlanCode") & "" <> Nothing Then
            lstr = objGridDT.Rows(0).Item("acvOutlayYear") & ":" & objGridDT.Rows(0).Item("acvPlanCode")
        End If
        SetCtrlVal(Me, "ctl_AcvPlanCode", lstr)


        lstr = ""
        If objGridDT.Rows(0).Item("acvOutlayCode") & "" <> "" Then
            lstr = objGridDT.Rows(0).Item("acvOutlayYear") & ":" & objGridDT.Rows(0).Item("acvOutlayCode")
        End If
        SetCtrlVal(Me, "ctl_AcvOutlayCode", lstr)

    End Sub

    ''' <summary>
    ''' Empty table with the detail schema, used wherever the working or session table is missing.
    ''' </summary>
    Private Function GetEmptyDT() As Data.DataTable
        Return DB.ActPayee.DAT.DAL.ActPayeeDtl.GetEmptyDT
    End Function

    Private Function CheckAllInputData() As String
        Dim msgError As String = ""

        If msgError = "" Then
            msgError = "OK"
        End If

        Return msgError
    End Function

    ''' <summary>
    ''' 新增資料
    ''' </summary>
    ''' <param name="parTrans"></param>
    ''' <remarks></remarks>
    Private Sub UpdateAddData(Optional ByVal parTrans As SqlTransaction = Nothing)

        Dim tmpConnection As SqlConnection = Nothing
        Dim tmpCommand As SqlCommand = Nothing
        ' CheckConnection prepares the command and connection and reports in blnTrans whether this
        ' method must finish the transaction. Only then does it commit, roll back on error and
        ' close the connection; otherwise that is left to whoever passed parTrans.
        Dim blnTrans As Boolean = DBSQLTool.CheckConnection(tmpCommand, parTrans, tmpConnection)

        Try

            ' The form is collected first so the insert uses the current control values.
            SaveGridData()
            ''ins 20160321 
            DB.ActPayee.DAT.DAL.ActPayeeMain.AutoUpdateDataToDBSrv(objGridDT, EnumClass.SqlDMLType.Add, tmpCommand, tmpConnection, parTrans)




            If blnTrans = True Then
                parTrans.Commit()
            End If
        Catch ex As Exception
            If blnTrans = True Then
                parTrans.Rollback()
            End If
            Throw ex
        Finally
            If blnTrans = True Then
                DBSQLTool.CloseCn(tmpConnection, tmpCommand, parTrans)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' 更新資料（刪除）
    ''' </summary>
    ''' <param name="parTrans"></param>
    ''' <remarks></remarks>
    Private Sub UpdateDeleteData(Optional ByVal parTrans As SqlTransaction = Nothing)

    End Sub

    ''' <summary>
    ''' 更新資料
    ''' </summary>
    ''' <param name="parTrans"></param>
    ''' <remarks></remarks>
    Private Sub UpdateEditData(Optional ByVal parTrans As SqlTransaction = Nothing)

    End Sub


    Protected Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            ' On success the window is closed by script; any error from the save is shown in a
            ' message box and the window stays open.
            SaveActPayeeDtlData()

            ScriptTool.CloseWebPageNoMsg()

        Catch ex As Exception
            WebMsgBox.Show(ex.Message)
        End Try
    End Sub

    ''20130702 
    Protected Sub BtnSaveAndAdd_Click(sender As Object, e As EventArgs) Handles BtnSaveAndAdd.Click
        Try
            ' Saves, then reseeds the form with the header keys and current selections so the next
            ' detail can be entered.
            SaveActPayeeDtlData()
            TxtClear()
            WebMsgBox.Show("存檔完成。")
        Catch ex As Exception
            WebMsgBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the form into the matching row of the session list without touching the database. A
    ''' zero acdNo means a new row, numbered one above the highest existing acdNo: rows 1, 2 and 5
    ''' give 6, and an empty list gives 1.
    ''' </summary>
    Private Sub SaveActPayeeDtlDataV1()
        Dim dt As Data.DataTable
        Dim idx As Integer
        Dim dr As Data.DataRow

        If strCtrlSessionID <> Nothing Then
            idx = -1
            dt = Session(strCtrlSessionID)

            If intCtrlAcdNo = 0 Then
                Dim newAcdNo As Integer = 1
                If dt.Rows.Count > 0 Then
                    ' Sorting descending puts the largest acdNo first; Val with an appended empty
                    ' string treats a null number as 0.
                    dt.DefaultView.Sort = " acdNo Desc"
                    newAcdNo = Val(dt.DefaultView(0).Item("AcdNo") & "") + 1
                End If
                ' The AcdNo setter stores the number in both the field and the control, so the
                ' Find below and later reads of the property see it.
                AcdNo = newAcdNo

                dr = dt.NewRow
                dr("aceYear") = intCtrlAceYear
                dr("aceNo") = intCtrlAceNo
                dr("acdNo") = newAcdNo
                dt.Rows.Add(dr)
            End If

            ' Re-sorting by the full key lets Find locate either the row just added or the
            ' existing one.
            dt.DefaultView.Sort = "aceYear, aceNo, acdNo"
            idx = dt.DefaultView.Find(New Object() {intCtrlAceYear, intCtrlAceNo, intCtrlAcdNo})

            dr = dt.DefaultView.Item(idx).Row
            ' CollectData fills the row from the controls, and the dropdown-derived columns are
            ' overwritten afterwards.
            CollectData(Me, dr, True)

            Dim lacvOutlayYear As String

            Dim lacvPlanCode As String
            Dim lacvOutlayCode As String

            Dim lacvPlanName As String
            Dim lacvOutlayName As String

            Dim Ddl As DropDownList = CType(FindCtrl(Me, "ctl_AcvPlanCode"), DropDownList)
            If Ddl Is Nothing = False Then
                lacvPlanCode = Ddl.SelectedValue
                If lacvPlanCode.IndexOf(":") >= 0 Then
                    lacvOutlayYear = lacvPlanCode.Split(":")(0)
                    lacvPlanCode = lacvPlanCode.Split(":")(1)
                End If
                lacvPlanName = Ddl.SelectedItem.Text
            End If

            Ddl = CType(FindCtrl(Me, "ctl_AcvOutlayCode"), DropDownList)
            If Ddl Is Nothing = False Then
                lacvOutlayCode = Ddl.SelectedValue
                If lacvOutlayCode.IndexOf(":") >= 0 Then
                    lacvOutlayYear = lacvOutlayCode.Split(":")(0)
                    lacvOutlayCode = lacvOutlayCode.Split(":")(1)
                End If
                ' Unlike SaveGridData, the outlay name is read even for an empty code and then
                ' blanked by the IIf below.
                lacvOutlayName = Ddl.SelectedItem.Text
            End If

            dr("acvOutlayYear") = IIf(Val(lacvOutlayYear & "") = Nothing, _
                          SessionManager.Default_Year, _
                          lacvOutlayYear)
            dr("acvPlanCode") = lacvPlanCode
            dr("acvOutlayCode") = lacvOutlayCode

            dr("acvPlanName") = IIf(lacvPlanCode <> Nothing, _
                                     lacvPlanName, "")
            dr("acvOutlayName") = IIf(lacvOutlayCode <> Nothing, _
                                     lacvOutlayName, "")

            ' Person-kind and department names are stored only when a value is selected, otherwise
            ' as empty strings.
            Ddl = CType(FindCtrl(Me, "ctl_AcnSubKind"), DropDownList)
            If Ddl Is Nothing = False Then
                dr("acnSubKind") = Ddl.SelectedValue
                dr("acnSubKindName") = IIf(Ddl.SelectedValue <> "", Ddl.SelectedItem.Text, "")
            End If

            Ddl = CType(FindCtrl(Me, "ctl_AcnDepCode"), DropDownList)
            If Ddl Is Nothing = False Then
                dr("acnDepCode") = Ddl.SelectedValue
                dr("acnDepName") = IIf(Ddl.SelectedValue <> "", Ddl.SelectedItem.Text, "")
            End If

            ' Writing the table back keeps the Session slot pointing at the updated list.
            Session(strCtrlSessionID) = dt
        End If

    End Sub

    ''' <summary>
    ''' Saves the form straight to the database. In Add mode a new acdNo is computed from the
    ''' session list and TableName and written into the controls before SaveGridData collects them,
    ''' so the number and the input-source flag reach row 0.
    ''' </summary>
    Public Sub SaveActPayeeDtlData()
        Dim dt As Data.DataTable
        Dim lSelectTableName As String

        dt = Session(strCtrlSessionID)
        ' An unset TableName falls back to "ZTempActPayeeDtl", which becomes "ZTempActPayeeDtlSelect",
        ' then assigned as the grid table's name.
        lSelectTableName = TableName & "Select"

        ''----------------------------------------------------
        '' ----控制資料項次不錯
        ''----------------------------------------------------
        If PageAction = PageAction.Add Then
            ' A missing session list is replaced by an empty one so numbering still has a table to
            ' work from.
            If dt Is Nothing Then
                dt = GetEmptyDT()
            End If

            Dim newAcdNo As Integer
            newAcdNo = DB.ActPayee.DAT.actPayeeFun.GetNewMaxAcdNoInEditStatus(dt, TableName)
            ctl_AcdNo.Text = newAcdNo
            ' Set before SaveGridData so the flag is collected into row 0.
            ctl_acnInputSourFlag.Value = "1"
        End If
        ''----------------------------------------------------

        SaveGridData()
        objGridDT.TableName = lSelectTableName

        If objGridDT.Rows.Count > 0 Then
            ' Display names are re-derived from item text after SaveGridData has filled row 0.
            If ctl_AcnDepCode.SelectedValue <> "" Then
                objGridDT.Rows(0).Item("acnDepName") = ctl_AcnDepCode.SelectedItem.Text
            End If
            If ctl_AcvPlanCode.SelectedValue <> "" Then
                objGridDT.Rows(0).Item("acvPlanName") = ctl_AcvPlanCode.SelectedItem.Text.Split(" ")(1)
            End If
            If ctl_AcvOutlayCode.SelectedValue <> "" Then
                ' The outlay text is code, three spaces and name, so empty entries are dropped
                ' before taking the second part: "5010   Salary" gives "Salary". The plan text is
                ' split on single spaces instead.
                objGridDT.Rows(0).Item("acvOutlayName") = ctl_AcvOutlayCode.SelectedItem.Text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)(1)
            End If
        End If


        ' No transaction is passed, so each call runs on its own.
        If PageAction = PageAction.Add Then
            DB.ActPayee.DAT.DAL.ActPayeeDtl.AutoUpdateDataToDBSrv(objGridDT, EnumClass.SqlDMLType.Add, Nothing, Nothing, Nothing)
        Else
            DB.ActPayee.DAT.DAL.ActPayeeDtl.AutoUpdateDataToDBSrv(objGridDT, EnumClass.SqlDMLType.Upd, Nothing, Nothing, Nothing)
        End If

        ' Reloads the rows for AceYear from strCtrlTableName, ordered by aceYear, aceNo, acdNo,
        ' and replaces the session list so the page that owns the slot sees the saved change.
        dt = DB.ActPayee.DAT.actPayeeDtlTemp.GetSelectDT(strCtrlTableName, AceYear, 0, 0, Nothing, Nothing, " aceYear, aceNo, acdNo ", Nothing, Nothing, Nothing, Nothing)
        Session(strCtrlSessionID) = dt

    End Sub

    ''20151020
    Protected Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' Looks up a payee by the trimmed employee code with a parameterised query. The first
        ' matching row's name, department, pay kind, bank, branch, account, ID number and email
        ' are copied into the form; a blank code does nothing, and no match shows a message.
        If ctl_AcnEmpCode.Text.Trim <> "" Then
            Dim vCmdText As String = ""
            Dim vPara As New DBBaseTool.ParameterCollection()
            Dim dt As Data.DataTable

            vCmdText = " Select  " & vbCrLf _
                       & "       *  " & vbCrLf _
                       & "   From dbo.fn_GetBasPayNameAndBankDataDT() " & vbCrLf _
                       & "       Where 1=1 And [受款人代碼]=@parPayCode " & vbCrLf
            vPara.Add(DBSQLTool.GetSqlParameter("@parPayCode", ctl_AcnEmpCode.Text.Trim(), SqlDbType.VarChar))

            dt = DBSQLTool.GetDBTable(vCmdText, vPara)
            If dt.Rows.Count > 0 Then
                SetCtrlVal(Me, "ctl_AcnEmpName", dt.Rows(0).Item("受款人名"))
                SetCtrlVal(Me, "ctl_AcnDepCode", dt.Rows(0).Item("部門代碼"))
                SetCtrlVal(Me, "ctl_AcnPayKind", dt.Rows(0).Item("受款人種類"))

                SetCtrlVal(Me, "ctl_AcnPayCode", dt.Rows(0).Item("受款人代碼"))
                SetCtrlVal(Me, "ctl_AcnBankCode", dt.Rows(0).Item("總行代碼"))
                SetCtrlVal(Me, "ctl_AcnBranchCode", dt.Rows(0).Item("分行代碼"))
                SetCtrlVal(Me, "ctl_AcnBankName", dt.Rows(0).Item("銀行名稱"))
                SetCtrlVal(Me, "ctl_AcnDepositorNo", dt.Rows(0).Item("銀行帳號"))
                SetCtrlVal(Me, "ctl_AcnDepositor", dt.Rows(0).Item("帳戶名稱"))
                SetCtrlVal(Me, "ctl_AcnPayID", dt.Rows(0).Item("身分證號"))
                SetCtrlVal(Me, "ctl_acnEMail", dt.Rows(0).Item("電子信箱"))

                SetCtrlVal(Me, "ctl_AcnDepCode", dt.Rows(0).Item("部門代碼"))
            Else
                WebMsgBox.Show("找不指定員工代碼的相關銀行資訊。")
            End If
        End If
    End Sub


    Protected Sub ctl_AcnEmpCode_TextChanged(sender As Object, e As EventArgs) Handles ctl_AcnEmpCode.TextChanged

    End Sub
End Class
