' Moves the values of a time-bucket entry page between its web controls and an in-memory DataSet,
' and uses that DataSet as the unit sent to and received from the server-side save call.
' FnInitDataset builds five single-row tables; FnAssignToDataset copies controls into row 0 of
' each table, FnRetriveFromDs copies row 0 back into the controls, and FnClearDataset blanks the
' row values. The enable, clear and focus methods switch the page between a key-entry state and a
' detail-entry state, and FnShowNonKeyFlds coordinates them. FnExecuteValues and FnPrintValues
' copy the controls into the DataSet, serialise and submit it, and reload the reply into the same
' DataSet before running FnExecuteTask.
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports Microsoft.VisualBasic
Imports TTUtility.WebTools
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports TTUtility
Imports Microsoft.Win32
Imports OMLib
Imports THEMEPROCBS

Partial Class UL_IRTimeBucket_Add
Inherits System.Web.UI.Page

#Region "  Enum & Methods for DATA OPERATIONS"

#Region " Initialize Dataset - FnInitDataSet "
    ''' <summary> 
    ''' Purpose   : Initialize the required Dataset along with the columns.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnInitDataset()
        ' Builds dsFlds from scratch and replaces any earlier DataSet, so every other method here
        ' can address tables by name and find row 0. Each table gets its one row before its
        ' columns are added. Columns added afterwards extend that existing row, so after this call
        ' every table holds exactly one row whose cells are all DBNull.
        Try
            Dim rRow As DataRow
            Dim rColumn As DataColumnCollection
            Dim cols As System.Type

            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            ' Table and column names are string keys repeated in every method below. Renaming one
            ' here means renaming it in FnAssignToDataset, FnRetriveFromDs, FnClearDataset and in
            ' any FnGetOrSetAddDet call, or the lookup returns Nothing or throws.
            dsFlds.Tables.Add("FAS_tGLCatgMst") '//HEADER01
            rRow = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
            dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRow)
            rColumn = dsFlds.Tables("FAS_tGLCatgMst").Columns
            With rColumn
                .Add("CatgPurpId", Type.GetType("System.String")) '(*)
            End With

            ' Holds a single detail record whose D-prefixed and plain columns are filled from
            ' separate controls. Amount is the only Double column; every other field, AsOnDate
            ' included, is stored as text.
            dsFlds.Tables.Add("ALM_tTimeBktData") '//GROUPGRID
            rRow = dsFlds.Tables("ALM_tTimeBktData").NewRow()
            dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRow)
            rColumn = dsFlds.Tables("ALM_tTimeBktData").Columns
            With rColumn
                .Add("DCataID", Type.GetType("System.String")) '(*)
                .Add("CataID", Type.GetType("System.String")) '(*)
                .Add("DBrId", Type.GetType("System.String")) '(*)
                .Add("BrId", Type.GetType("System.String")) '(*)
                .Add("DPrdId", Type.GetType("System.String")) '(*)
                .Add("PrdId", Type.GetType("System.String")) '(*)
                .Add("AsOnDate", Type.GetType("System.String")) '(*)
                .Add("DTimeBktID", Type.GetType("System.String")) '(*)
                .Add("TimeBktID", Type.GetType("System.String")) '(*)
                .Add("Type", Type.GetType("System.String")) '(*)
                .Add("Amount", Type.GetType("System.Double")) '(*)
            End With

            ' Stores page-level hidden values together with the grid's serialised state, so the
            ' grid contents travel inside the same DataSet as the form fields. GridRecCnt is
            ' Int32, while the other three grid values are strings.
            dsFlds.Tables.Add("TBLCONTROL") '//HIDDENDATA
            rRow = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLCONTROL").Columns
            With rColumn
                .Add("oprtnBranch", Type.GetType("System.String")) '(*)
                .Add("MnuID", Type.GetType("System.String")) '(*)
                .Add("GrdTimeBkt_GrdXml", Type.GetType("System.String"))
                .Add("GrdTimeBkt_TotXml", Type.GetType("System.String"))
                .Add("GrdTimeBkt_DelRows", Type.GetType("System.String"))
                .Add("GrdTimeBkt_GridRecCnt", Type.GetType("System.Int32"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF") '//HIDDENDATA
            rRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLCONTROLDEF").Columns
            With rColumn
                .Add("HDU_PK_ID", Type.GetType("System.String")) '(*)
                .Add("URL", Type.GetType("System.String")) '(*)
                .Add("DynTlBrChange", Type.GetType("System.String")) '(*)
                .Add("DisableAll", Type.GetType("System.String")) '(*)
            End With

            ' Holds per-control enable, visible, readonly, row-hide, clear and focus settings.
            ' This code only makes sure the table has a row, then passes the whole DataSet to
            ' ProcClearOMTaskDS or FnGetOMTaskGroup.
            dsFlds.Tables.Add("TBLOMTASK") '//GROUPGRID
            rRow = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(rRow)
            rColumn = dsFlds.Tables("TBLOMTASK").Columns
            With rColumn
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With

        Catch
            ' Rethrows the original exception with its stack intact. Like every method here, this
            ' one handles no error itself, so each failure reaches the caller.
            Throw
        End Try
    End Function
#End Region

#Region " Update Dataset from Controls - FnAssignToDataset "
    ''' <summary> 
    ''' Purpose   : Assign the value from the controls into appropriate dataset columns.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnAssignToDataset()
        ' Copies the current control values into row 0 of each table. FnExecuteValues and
        ' FnPrintValues run this first, before serialising. FnInitDataset must already have run,
        ' because a table lookup on a missing table returns Nothing and the next access throws.
        Try
            '-- Varaibles -> For DataSet
            Dim rRowHead01 As DataRow
            Dim rRowGGrid As DataRow
            Dim rRowHidden01Cntl As DataRow
            Dim rRowHidden01CntlDef As DataRow
            Dim rRowOMTaskGroup As DataRow

            ' This guard recreates row 0 if the table has been emptied, so the With block never
            ' indexes an empty Rows collection. The same guard precedes each table below.
            If Not dsFlds.Tables("FAS_tGLCatgMst").Rows.Count > 0 Then '//HEADER01
                rRowHead01 = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
                dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRowHead01)
            End If

            With dsFlds.Tables("FAS_tGLCatgMst").Rows(0) '//HEADER01
                ' SelectedItem must not be Nothing, so the combo needs at least one item. The
                ' stored value is the item's Value, not its display text.
                .Item("CatgPurpId") = CBOCatgPurpId.SelectedItem.Value.ToString  '(*)it val
            End With

            If Not dsFlds.Tables("ALM_tTimeBktData").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("ALM_tTimeBktData").NewRow()
                dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("ALM_tTimeBktData").Rows(0) '//GROUPGRID
                .Item("DCataID") = DTXTCataID.Text.ToString '(*)
                .Item("CataID") = TXTCataID.Text.ToString '(*)
                .Item("DBrId") = DTXTBrId.Text.ToString '(*)
                .Item("BrId") = TXTBrId.Text.ToString '(*)
                .Item("DPrdId") = DTXTPrdId.Text.ToString '(*)
                .Item("PrdId") = TXTPrdId.Text.ToString '(*)
                .Item("AsOnDate") = TXTAsOnDate.Text.ToString '(*)
                .Item("DTimeBktID") = DLBLTimeBktID.Text.ToString '(*)
                .Item("TimeBktID") = LBLTimeBktID.Text.ToString '(*)
                .Item("Type") = LBLType.Text.ToString '(*)
                ' NumericValue goes straight into the Double column, while the other fields here
                ' are copied as text.
                .Item("Amount") = TTNAmount.NumericValue '(*)
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("oprtnBranch") = HDNoprtnBranch.Value.ToString '(*)
                .Item("MnuID") = HDNMnuID.Value.ToString '(*)
                ' The grid's four state values are read through properties that FnRetriveFromDs
                ' later writes. The grid therefore round-trips through the DataSet as rows XML,
                ' totals XML, deleted-row list and record count.
                .Item("GrdTimeBkt_GrdXml") = GRDGrdTimeBkt.GetGridXml
                .Item("GrdTimeBkt_TotXml") = GRDGrdTimeBkt.GetTotXml
                .Item("GrdTimeBkt_DelRows") = GRDGrdTimeBkt.GetDelRows
                .Item("GrdTimeBkt_GridRecCnt") = GRDGrdTimeBkt.GetRecCnt
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString '(*)
                .Item("URL") = HDN_URL.Value.ToString '(*)
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString '(*)
                .Item("DisableAll") = HDNDisableAll.Value.ToString '(*)
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            ' Runs after the row check, so ProcClearOMTaskDS always receives a TBLOMTASK table
            ' with at least one row.
            Call ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Populate Controls from Dataset - FnRetriveFromDs "
    ''' <summary> 
    ''' Purpose   : Populate the values from the Dataset back to the controls.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnRetriveFromDs()
        ' Reverses FnAssignToDataset: reads row 0 of each table into the matching controls. Every
        ' cell passes through FnChkDBNull with a type name, which lets the all-DBNull rows left by
        ' FnInitDataset be loaded as well.
        Try
            '-- Auditor Data (Enter/Query Mode)
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            ' The audit labels come from FnRtnColValue keys rather than from dsFlds, and they are
            ' set before any table is read.
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            '-- Varaibles -> From DataSet
            Dim rRowHead01 As DataRow
            Dim rRowGGrid As DataRow
            Dim rRowHidden01Cntl As DataRow
            Dim rRowHidden01CntlDef As DataRow
            Dim rRowOMTaskGroup As DataRow

            If Not dsFlds.Tables("FAS_tGLCatgMst").Rows.Count > 0 Then '//HEADER01
                rRowHead01 = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
                dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRowHead01)
            End If

            With dsFlds.Tables("FAS_tGLCatgMst").Rows(0) '//HEADER01
                ' ClearSelection must run first, because a DropDownList throws when more than one
                ' item is marked selected. FindByValue returns Nothing when no item matches, so
                ' the stored value must be one of the list's item values.
                CBOCatgPurpId.ClearSelection()
                CBOCatgPurpId.Items.FindByValue(FnChkDBNull(.Item("CatgPurpId"), "String")).Selected = True '(*)
            End With

            If Not dsFlds.Tables("ALM_tTimeBktData").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("ALM_tTimeBktData").NewRow()
                dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("ALM_tTimeBktData").Rows(0) '//GROUPGRID
                DTXTCataID.Text = FnChkDBNull(.Item("DCataID"), "String") '(*)
                TXTCataID.Text = FnChkDBNull(.Item("CataID"), "String") '(*)
                DTXTBrId.Text = FnChkDBNull(.Item("DBrId"), "String") '(*)
                TXTBrId.Text = FnChkDBNull(.Item("BrId"), "String") '(*)
                DTXTPrdId.Text = FnChkDBNull(.Item("DPrdId"), "String") '(*)
                TXTPrdId.Text = FnChkDBNull(.Item("PrdId"), "String") '(*)
                TXTAsOnDate.Text = FnChkDBNull(.Item("AsOnDate"), "String") '(*)
                DLBLTimeBktID.Text = FnChkDBNull(.Item("DTimeBktID"), "String") '(*)
                LBLTimeBktID.Text = FnChkDBNull(.Item("TimeBktID"), "String") '(*)
                LBLType.Text = FnChkDBNull(.Item("Type"), "String") '(*)
                ' Amount is converted as "Double" and written into Text, the reverse of reading
                ' NumericValue on save.
                TTNAmount.Text = FnChkDBNull(.Item("Amount"), "Double") '(*)
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                HDNoprtnBranch.Value = FnChkDBNull(.Item("oprtnBranch"), "String") '(*)
                HDNMnuID.Value = FnChkDBNull(.Item("MnuID"), "String") '(*)
                ' Writing these properties restores the grid's rows, totals, deletions and record
                ' count from whatever dsFlds holds, either the state saved by FnAssignToDataset or
                ' the reply loaded by FnExecuteValues.
                GRDGrdTimeBkt.GetGridXml = FnChkDBNull(.Item("GrdTimeBkt_GrdXml"), "String")
                GRDGrdTimeBkt.GetTotXml = FnChkDBNull(.Item("GrdTimeBkt_TotXml"), "String")
                GRDGrdTimeBkt.GetDelRows = FnChkDBNull(.Item("GrdTimeBkt_DelRows"), "String")
                ' The "Int32" conversion matches the column type. After FnClearDataset this cell
                ' is 0, so the grid receives a record count of 0.
                GRDGrdTimeBkt.GetRecCnt = FnChkDBNull(.Item("GrdTimeBkt_GridRecCnt"), "Int32")
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0) '//HIDDENDATA
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String") '(*)
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String") '(*)
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String") '(*)
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String") '(*)
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            ' Runs last, after the row check guarantees TBLOMTASK has a row, and receives the
            ' whole DataSet rather than a single table.
            Call FnGetOMTaskGroup(dsFlds)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Clear the controls values - FnClearParentFrmCtls "
    '/// <summary> 
    '/// Purpose   : Clear the controls of the Parent Frame about to be shown.
    '/// Created By: Unknown
    '/// </summary>
    '/// <remarks>
    '/// Modified on 31-12-2006
    '/// </remarks>
    Public Function FnClearParentFrmCtls()
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Clear the controls values - FnClearCtls "
    ''' <summary> 
    ''' Purpose   : Clear the controls of the Current Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnClearCtls()
        ' Clears the detail controls and the TBLCONTROLDEF hidden fields, while FnClearKeyCtls
        ' handles the key controls. dsFlds is not touched, so a later FnRetriveFromDs puts the old
        ' values back unless FnClearDataset runs first.
        Try
            ' Empties the grid control itself; the grid XML already saved in TBLCONTROL stays as
            ' it was.
            GRDGrdTimeBkt.ClearGrid()
            DLBLTimeBktID.Text = ""  '(*)
            LBLTimeBktID.Text = ""  '(*)
            LBLType.Text = ""  '(*)
            TTNAmount.Text = ""  '(*)
            HDN_HDU_PK_ID.Value = ""  '(*)
            HDN_URL.Value = ""  '(*)
            HdnDynTlBrChange.Value = ""  '(*)
            HDNDisableAll.Value = ""  '(*)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Clear the Key controls values - FnClearParentFrmKeyCtls "
    ''' <summary> 
    ''' Purpose   : Clear the key controls of the Parent Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnClearParentFrmKeyCtls()
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Clear the Key controls values - FnClearKeyCtls "
    ''' <summary> 
    ''' Purpose   : Clear the key controls of the Current Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnClearKeyCtls()
        ' Clears the key combo and the seven key text boxes, including both the D-prefixed and
        ' plain ones. HDNoprtnBranch and HDNMnuID are cleared by neither clear method.
        Try

            CBOCatgPurpId.ClearSelection() '(*)
            DTXTCataID.Text = ""  '(*)
            TXTCataID.Text = ""  '(*)
            DTXTBrId.Text = ""  '(*)
            TXTBrId.Text = ""  '(*)
            DTXTPrdId.Text = ""  '(*)
            TXTPrdId.Text = ""  '(*)
            TXTAsOnDate.Text = ""  '(*)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Focus on First Key control - FnFocusToFirstCtl "
    ''' <summary> 
    ''' Purpose   : To Focus the first control from the group of contls about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnFocusToFirstCtl()
        ' Gives focus to the amount box, the first detail control, only when it is enabled. Both
        ' branches do the same thing, so child and stand-alone pages behave alike.
        Try

            If IsChildPage Then
                If TTNAmount.Enabled Then
                    SetFocus("TTNAmount")
                End If
            Else
                If TTNAmount.Enabled Then
                    SetFocus("TTNAmount")
                End If
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the controls for input - FnEnableParentFrmCtls(Enabled As Boolean) "
    ''' <summary> 
    ''' Purpose   : Enable/Disable all the controls of the Parent Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        ' Holds only the rethrow wrapper, so when FnShowNonKeyFlds calls it, or the other
        ' ParentFrm enable methods, nothing on this page changes.
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the controls for input - FnEnableCtls"
    ''' <summary> 
    ''' Purpose   : Enable/Disable all the controls of the Current Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        ' Toggles the detail controls. The add button is an HTML control with a Disabled property,
        ' so it takes the inverted flag: Enabled True gives Disabled False.
        Try
            GRDGrdTimeBkt.Enabled = Enabled
            btnAddToGRDGrdTimeBkt.Disabled = Not Enabled
            LBLTimeBktID.Enabled = Enabled  '(*)
            LBLType.Enabled = Enabled  '(*)
            TTNAmount.Enabled = Enabled  '(*)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the buttons - FnEnableParentFrmBtnCtls(Enabled As Boolean)"
    ''' <summary> 
    ''' Purpose   : Enable/Disable the buttons-ADD/EDIT/DELETE of the Parent Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the buttons - FnEnableBtnCtls"
    ''' <summary> 
    ''' Purpose   : Enable/Disable the buttons-ADD/EDIT/DELETE of the Current Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the Key controls for input - FnEnableParentFrmKeyCtls(Enabled As Boolean)"
    ''' <summary> 
    ''' Purpose   : Enable/Disable the key controls of the Parent Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try


        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the Key controls for input - FnEnableKeyCtls "
    ''' <summary> 
    ''' Purpose   : Enable/Disable the key controls of the Current Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        ' Toggles the combo and the four plain key text boxes. The D-prefixed text boxes are not
        ' touched and keep whatever state they already have.
        Try

            CBOCatgPurpId.Enabled = Enabled '(*)'
            TXTCataID.Enabled = Enabled  '(*)
            TXTBrId.Enabled = Enabled  '(*)
            TXTPrdId.Enabled = Enabled  '(*)
            TXTAsOnDate.Enabled = Enabled  '(*)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the SubKey controls for input - FnEnableParentFrmSubKeyCtls(Enabled As Boolean)"
    ''' <summary> 
    ''' Purpose   : Enable/Disable the sub key controls of the Parent Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the SubKey controls for input - FnEnableSubKeyCtls "
    ''' <summary> 
    ''' Purpose   : Enable/Disable the sub-key controls of the Current Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        ' Toggles the four find buttons beside the key text boxes and sets their CSS class so
        ' their look matches their state.
        Try
            TTFTXTCataID.Disabled = Not Enabled  '(*)
            TTFTXTPrdId.Disabled = Not Enabled  '(*)
            TTFTXTBrId.Disabled = Not Enabled  '(*)
            TTFTXTAsOnDate.Disabled = Not Enabled  '(*)
            ' Removing Class first means the Add below leaves a single class value: "find" when
            ' enabled, "finddisabled" when disabled.
            TTFTXTCataID.Attributes.Remove("Class")
            TTFTXTPrdId.Attributes.Remove("Class")
            TTFTXTBrId.Attributes.Remove("Class")
            TTFTXTAsOnDate.Attributes.Remove("Class")

            If Enabled Then
                TTFTXTCataID.Attributes.Add("Class", "find")
                TTFTXTPrdId.Attributes.Add("Class", "find")
                TTFTXTBrId.Attributes.Add("Class", "find")
                TTFTXTAsOnDate.Attributes.Add("Class", "find")
            Else
                TTFTXTCataID.Attributes.Add("Class", "finddisabled")
                TTFTXTPrdId.Attributes.Add("Class", "finddisabled")
                TTFTXTBrId.Attributes.Add("Class", "finddisabled")
                TTFTXTAsOnDate.Attributes.Add("Class", "finddisabled")
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the Sub controls for input - FnEnableParentFrmSubCtls(Enabled As Boolean)"
    ''' <summary> 
    ''' Purpose   : Enable/Disable the sub controls of the Parent Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Enable/Disable the Sub controls for input - FnEnableSubCtls "
    ''' <summary> 
    ''' Purpose   : Enable/Disable the sub controls of the Current Frame about to be shown.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try


        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Show hidden fields on deletion - FnGetOrSetAddDet(CtlName As String, TableName As String, SetXml As Boolean)"
    ''' <summary> 
    ''' Purpose   : Set the Hidden Fields on delete from the Grid Screen.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        ' Copies one cell, from column CtlName in row 0 of TableName, into the Hdnxml hidden
        ' field; with SetXml False it does nothing. For example, ("GrdTimeBkt_GrdXml",
        ' "TBLCONTROL", True) puts the grid XML saved by FnAssignToDataset into Hdnxml. Unlike the
        ' other methods it adds no row, so the table must already have one.
        Try
            If SetXml Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0)(CtlName)
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "FnClearDataSet"
    ''' <summary> 
    ''' Purpose   : To clear dataset.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 27-12-2006
    ''' </remarks>
    Public Function FnClearDataset()
        ' Blanks row 0 of every table instead of removing rows, so each table keeps the shape and
        ' single row that FnInitDataset gave it. Text columns get "" and numeric columns get 0
        ' rather than DBNull, so a following FnRetriveFromDs shows empty boxes and an amount
        ' converted from 0.
        Try
            '-- Varaibles -> From DataSet
            Dim rRowHead01 As DataRow
            Dim rRowGGrid As DataRow
            Dim rRowHidden01Cntl As DataRow
            Dim rRowHidden01CntlDef As DataRow
            Dim rRowOMTaskGroup As DataRow

            If Not dsFlds.Tables("FAS_tGLCatgMst").Rows.Count > 0 Then '//HEADER01
                rRowHead01 = dsFlds.Tables("FAS_tGLCatgMst").NewRow()
                dsFlds.Tables("FAS_tGLCatgMst").Rows.Add(rRowHead01)
            End If

            With dsFlds.Tables("FAS_tGLCatgMst").Rows(0) '//HEADER01
                .Item("CatgPurpId") = ""  '(*)
            End With

            If Not dsFlds.Tables("ALM_tTimeBktData").Rows.Count > 0 Then '//GROUPGRID
                rRowGGrid = dsFlds.Tables("ALM_tTimeBktData").NewRow()
                dsFlds.Tables("ALM_tTimeBktData").Rows.Add(rRowGGrid)
            End If

            With dsFlds.Tables("ALM_tTimeBktData").Rows(0) '//GROUPGRID
                .Item("DCataID") = ""  '(*)
                .Item("CataID") = ""  '(*)
                .Item("DBrId") = ""  '(*)
                .Item("BrId") = ""  '(*)
                .Item("DPrdId") = ""  '(*)
                .Item("PrdId") = ""  '(*)
                .Item("AsOnDate") = ""  '(*)
                .Item("DTimeBktID") = ""  '(*)
                .Item("TimeBktID") = ""  '(*)
                .Item("Type") = ""  '(*)
                ' Amount and, below, GridRecCnt get 0 rather than "" because their columns are
                ' numeric.
                .Item("Amount") = 0  '(*)
            End With

            If Not dsFlds.Tables("TBLCONTROL").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01Cntl = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(rRowHidden01Cntl)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("oprtnBranch") = ""  '(*)
                .Item("MnuID") = ""  '(*)
                .Item("GrdTimeBkt_GrdXml") = ""
                .Item("GrdTimeBkt_TotXml") = ""
                .Item("GrdTimeBkt_DelRows") = ""
                .Item("GrdTimeBkt_GridRecCnt") = 0
            End With

            If Not dsFlds.Tables("TBLCONTROLDEF").Rows.Count > 0 Then  '//HIDDENDATA
                rRowHidden01CntlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(rRowHidden01CntlDef)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""  '(*)
                .Item("URL") = ""  '(*)
                .Item("DynTlBrChange") = ""  '(*)
                .Item("DisableAll") = ""  '(*)
            End With

            If Not dsFlds.Tables("TBLOMTASK").Rows.Count > 0 Then
                rRowOMTaskGroup = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(rRowOMTaskGroup)
            End If
            ' Clears TBLOMTASK through ProcClearOMTaskDS, the same call that ends
            ' FnAssignToDataset.
            Call ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Show non-key fields (after hiding the keys or enabling viceversa) - FnShowNonKeyFlds(ShwNonKeyflds As Boolean, ByVal IsSetFocus As Boolean = True)"
    ''' <summary> 
    ''' Purpose   : Show the non-key field in the Current Screen.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)

        ' Switches between key entry (ShwNonKeyflds False) and detail entry (True); the detail and
        ' key groups always get opposite flags. For example, True on a stand-alone page enables
        ' the detail controls, disables the key controls, gives the find buttons the
        ' "finddisabled" class and focuses TTNAmount. False reverses each of these and focuses
        ' CBOCatgPurpId.
        Try
            ' On a child page every parent-frame group is disabled whatever the mode, so only this
            ' frame's controls can become editable.
            If IsChildPage Then
                FnEnableParentFrmCtls(False)
                FnEnableParentFrmSubCtls(False)
                FnEnableParentFrmKeyCtls(False)
                FnEnableParentFrmSubKeyCtls(False)
            Else
                FnEnableParentFrmCtls(ShwNonKeyflds)
                FnEnableParentFrmSubCtls(ShwNonKeyflds)
                FnEnableParentFrmKeyCtls(Not ShwNonKeyflds)
                FnEnableParentFrmSubKeyCtls(Not ShwNonKeyflds)
            End If
            FnEnableCtls(ShwNonKeyflds)
            FnEnableSubCtls(ShwNonKeyflds)
            FnEnableKeyCtls(Not ShwNonKeyflds)
            FnEnableSubKeyCtls(Not ShwNonKeyflds)
            ' Passing IsSetFocus False lets a caller change the mode without moving the cursor.
            If IsSetFocus Then
                If ShwNonKeyflds Then
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()
                End If
            End If
        Catch
            Throw
        End Try

    End Function
#End Region

#Region " //Focus to First Key Control - FnFocusToFirstKCtl() "
    ''' <summary> 
    ''' Purpose   : On changing the QUERY/ENTER the First Key Control must have Focus.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 31-12-2006
    ''' </remarks>
    Public Function FnFocusToFirstKCtl()

        ' Gives focus to the category combo, the first key control, only when it is enabled. Both
        ' branches do the same thing.
        Try
            If IsChildPage Then
                If CBOCatgPurpId.Enabled Then
                    SetFocus("CBOCatgPurpId")
                End If
            Else
                If CBOCatgPurpId.Enabled Then
                    SetFocus("CBOCatgPurpId")
                End If
            End If
        Catch
            Throw
        End Try

    End Function
#End Region

#Region " Button Add Click -> Calling Mthod for DB Operation -> Insert - FnExecuteValues "
    ''' <summary> 
    ''' Purpose   : Adding the Valid data to the DB.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 01-01-2007
    ''' </remarks>
    Public Function FnExecuteValues()
        ' Save path. Controls are copied into dsFlds first, then the timestamp is written, then
        ' the DataSet is serialised, so the XML sent carries the latest input and time.
        Try

            FnAssignToDataset()
            Dim StrRtnInfo As String()

            ' The timestamp is the date formatted with Global_asax.DateFormat, followed by two
            ' spaces and the TimeSpan text. At 14:05:09.5 the time part reads "14:05:09.5000000".
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' FuncSetXMLString turns ColnEntVar and dsFlds into one XML string, and FnSetToDB
            ' submits it with blnAllowOverride. The returned array must hold at least two
            ' elements, because elements 0 and 1 are both read below.
            StrRtnInfo = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            ' Element 1 is parsed back into the same dsFlds, so after this line the DataSet holds
            ' the reply rather than the posted input.
            objXmlMsg.FuncGetXMLString(StrRtnInfo(1), ColnEntVar, dsFlds, StrRtnErrMsg)

            ' Element 0 becomes the return value. FnExecuteTask runs only after dsFlds has been
            ' reloaded.
            FnExecuteValues = StrRtnInfo(0)

            Call FnExecuteTask()

        Catch
            Throw
        End Try
    End Function

#End Region

#Region " Button Add Click -> Calling Mthod for DB Operation -> Prints - FnPrintValues "
    ''' <summary> 
    ''' Purpose   : Printing the Valid data to the DB.
    ''' Created By: Unknown
    ''' </summary>
    ''' <remarks>
    ''' Modified on 01-01-2007
    ''' </remarks>
    Public Function FnPrintValues()
        ' Follows the same sequence as FnExecuteValues: copy the controls, stamp evDateTime,
        ' submit the XML, reload element 1 into dsFlds, return element 0, then run FnExecuteTask.
        Try

            FnAssignToDataset()
            Dim StrRtnInfo As String()

            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            StrRtnInfo = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnInfo(1), ColnEntVar, dsFlds, StrRtnErrMsg)

            FnPrintValues = StrRtnInfo(0)
            Call FnExecuteTask()

        Catch
            Throw
        End Try
    End Function

#End Region

#End Region

End Class
