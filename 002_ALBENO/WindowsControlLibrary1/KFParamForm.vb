Namespace SyneNia.UKFSSTInterface

    ''' <summary>
    ''' Shows and edits the parameters of one Kalman filter run: for each parameter its active
    ''' switch, value and standard deviation, then the run settings and the fit statistics.
    ''' Engine picks the parameter set (1 UKFSST, 2 KFTrack).
    ''' </summary>
    Public Class KFParamForm
        Inherits UserControl

        ' Property names in the driver's parameter classes; each has a matching ...Active and ...StdDev.
        Private Shared ReadOnly Names() As String = {"U", "V", "D", "BX", "BY", "SX", "SY", "A0", "B0", "BSST", "SSST", "R", "VScale"}
        ''' <summary>
        ''' Captions(i) labels Names(i), and Engines(i) gives that row's engines, so all three
        ''' arrays must keep the same length and order. Reordering one without the others puts the
        ''' wrong label or engine mask on a row.
        ''' </summary>
        Private Shared ReadOnly Captions() As String = {"u (east drift)", "v (north drift)", "D (diffusion)", "bx (lon bias)", "by (lat bias)",
            "sx (lon error)", "sy (lat error)", "a0", "b0", "bsst (SST bias)", "ssst (SST error)", "radius", "vscale"}
        ' Which engines each row belongs to: 3 both, 1 UKFSST only, 2 KFTrack only.
        Private Shared ReadOnly Engines() As Integer = {3, 3, 3, 3, 3, 3, 3, 3, 3, 1, 1, 1, 2}

        ''' <summary>
        ''' The table has four auto-sized columns, filled row by row by AddRow. Row 0 is the header,
        ''' rows 1 to 13 are the parameters, and the run settings and statistics rows follow.
        ''' </summary>
        Private ReadOnly table As New TableLayoutPanel
        ''' <summary>
        ''' Only the parameter rows are added here, so rowControls(i) holds the cells of Names(i),
        ''' which is the indexing that ShowRows relies on.
        ''' </summary>
        Private ReadOnly rowControls As New List(Of Control())
        ''' <summary>
        ''' Kept in a field so that ShowRows can hide the header together with the standard
        ''' deviation column.
        ''' </summary>
        Private ReadOnly stdHeader As Label = Caption("Std. dev.")
        ''' <summary>
        ''' These three arrays are sized from Names and filled in New, one control per parameter
        ''' row.
        ''' </summary>
        Private ReadOnly chkActive(Names.Length - 1) As CheckBox
        Private ReadOnly txtValue(Names.Length - 1) As TextBox
        Private ReadOnly txtStdDev(Names.Length - 1) As TextBox
        Private ReadOnly chkFixFirst As New CheckBox With {.Name = "chkFixFirst", .Text = "Fix first position", .AutoSize = True}
        Private ReadOnly chkFixLast As New CheckBox With {.Name = "chkFixLast", .Text = "Fix last position", .AutoSize = True}
        ''' <summary>
        ''' The item index is the VarFlag value itself, 0 to 3, so the item order must not change.
        ''' </summary>
        Private ReadOnly cboVarFlag As New ComboBox With {.Name = "cboVarFlag", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 80}
        Private ReadOnly txtDerivativePenalty As New TextBox With {.Name = "txtDerivativePenalty", .Width = 80}
        ''' <summary>
        ''' These three statistics boxes are read-only, but GetParams still parses their text, so
        ''' they must always hold a number.
        ''' </summary>
        Private ReadOnly txtNumParams As New TextBox With {.Name = "txtNumParams", .Width = 80, .ReadOnly = True}
        Private ReadOnly txtNegLogLike As New TextBox With {.Name = "txtNegLogLike", .Width = 80, .ReadOnly = True}
        Private ReadOnly txtMaxGradComp As New TextBox With {.Name = "txtMaxGradComp", .Width = 80, .ReadOnly = True}
        ''' <summary>
        ''' With AutoCheck off, a click does not toggle the box; only SetFromParam sets it.
        ''' </summary>
        Private ReadOnly chkConverges As New CheckBox With {.Name = "chkConverges", .Text = "Converges", .AutoSize = True, .AutoCheck = False}
        Private ReadOnly btnUseLast As New Button With {.Name = "btnUseLastOutput", .Text = "Start from last output", .AutoSize = True}
        ''' <summary>
        ''' EngineBit treats any value other than ENGINE_KFTRACK as UKFSST.
        ''' </summary>
        Private mEngine As Integer = Global.SyneNia.UKFSSTDriver.KFilterParam.ENGINE_UKFSST
        Private mHideStdDev As Boolean

        ''' <summary>Raised when the user asks to start from the last run's output.</summary>
        Public Event UseLastOutput As EventHandler

        Public Sub New()
            table.Dock = DockStyle.Fill
            table.AutoScroll = True
            table.ColumnCount = 4
            For i As Integer = 0 To 3
                table.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            Next
            AddRow(Caption("Parameter"), Caption("Active"), Caption("Value"), stdHeader)
            ' Each parameter row gets four cells: caption, Active box, value box and read-only
            ' StdDev box.
            For i As Integer = 0 To Names.Length - 1
                chkActive(i) = New CheckBox With {.Name = "chk" & Names(i), .AutoSize = True}
                txtValue(i) = New TextBox With {.Name = "txt" & Names(i), .Width = 80}
                txtStdDev(i) = New TextBox With {.Name = "txt" & Names(i) & "StdDev", .ReadOnly = True, .Width = 80}
                rowControls.Add(AddRow(Caption(Captions(i)), chkActive(i), txtValue(i), txtStdDev(i)))
            Next
            ' The items are added before SetFromParam sets SelectedIndex, which would throw on an
            ' empty list.
            cboVarFlag.Items.AddRange(New Object() {"0 uniform", "1 solstice", "2 daily", "3 specified"})
            ' Nothing leaves column 1 empty. chkFixLast sits in column 2 and, as the last of three
            ' cells, spans 4-3+1 = 2 columns.
            AddRow(chkFixFirst, Nothing, chkFixLast)
            AddRow(Caption("VarFlag (lat. error)"), Nothing, cboVarFlag)
            AddRow(Caption("Derivative penalty"), Nothing, txtDerivativePenalty)
            AddRow(Caption("Number of parameters"), Nothing, txtNumParams)
            AddRow(Caption("Neg. log likelihood"), Nothing, txtNegLogLike)
            AddRow(Caption("Max. gradient"), Nothing, txtMaxGradComp)
            AddRow(chkConverges, Nothing, btnUseLast)
            ' The handler passes the control itself as sender.
            AddHandler btnUseLast.Click, Sub(s, e) RaiseEvent UseLastOutput(Me, EventArgs.Empty)
            Controls.Add(table)
            ' Start from each engine's defaults, so that switching Engine shows sensible values.
            SetFromParam(New Global.SyneNia.UKFSSTDriver.KFTrackParam())
            ' The order matters. The KFTrack defaults fill the shared rows and VScale, then the
            ' UKFSST defaults overwrite the shared rows and every setting, adding BSST, SSST and
            ' R. So only VScale keeps a KFTrack default.
            SetFromParam(New Global.SyneNia.UKFSSTDriver.UKFSSTParams())
            ' Applies the starting Engine and the visible StdDev column, since neither property
            ' setter has run yet.
            ShowRows()
        End Sub

        ''' <summary>1 UKFSST or 2 KFTrack: which parameters are shown and which type GetParams returns.</summary>
        Public Property Engine As Integer
            Get
                Return mEngine
            End Get
            Set(ByVal value As Integer)
                ' Switching engines does not reload any values; rows are only shown or hidden.
                mEngine = value
                ShowRows()
            End Set
        End Property

        ''' <summary>
        ''' Hides the standard deviation column (for starting values, which have none); only then is
        ''' "Start from last output" shown, as only starting values take it.
        ''' </summary>
        Public Property HideStdDevCol As Boolean
            Get
                Return mHideStdDev
            End Get
            Set(ByVal value As Boolean)
                mHideStdDev = value
                ShowRows()
            End Set
        End Property

        ''' <summary>A new UKFSSTParams or KFTrackParam (by Engine) holding what the control shows.</summary>
        Public Function GetParams() As Global.SyneNia.UKFSSTDriver.KFilterParam
            Dim p As Global.SyneNia.UKFSSTDriver.KFilterParam
            If mEngine = Global.SyneNia.UKFSSTDriver.KFilterParam.ENGINE_KFTRACK Then
                p = New Global.SyneNia.UKFSSTDriver.KFTrackParam()
            Else
                p = New Global.SyneNia.UKFSSTDriver.UKFSSTParams()
            End If
            For i As Integer = 0 To Names.Length - 1
                ' Rows of the other engine are skipped and keep the new object's defaults. For
                ' example, with Engine 2 the BSST, SSST and R rows (mask 1) are skipped and VScale
                ' (mask 2) is written.
                If (Engines(i) And EngineBit()) <> 0 Then
                    ' CallByName looks up each property by name at run time, so every name needs
                    ' matching Active and StdDev properties on both parameter classes.
                    CallByName(p, Names(i) & "Active", CallType.Let, chkActive(i).Checked)
                    ' Text that is not a number makes Double.Parse throw, and GetParams then
                    ' returns nothing.
                    CallByName(p, Names(i), CallType.Let, Double.Parse(txtValue(i).Text))
                    CallByName(p, Names(i) & "StdDev", CallType.Let, Double.Parse(txtStdDev(i).Text))
                End If
            Next
            p.FixFirst = chkFixFirst.Checked
            p.FixLast = chkFixLast.Checked
            ' With no item selected this is -1.
            p.VarFlag = cboVarFlag.SelectedIndex
            p.DerivativePenalty = Double.Parse(txtDerivativePenalty.Text)
            p.NumParams = Integer.Parse(txtNumParams.Text)
            p.NegLogLike = Double.Parse(txtNegLogLike.Text)
            p.MaxGradComp = Double.Parse(txtMaxGradComp.Text)
            p.Converges = chkConverges.Checked
            Return p
        End Function

        ''' <summary>Shows the values of param; rows of the other engine keep theirs.</summary>
        Public Sub SetFromParam(ByVal param As Global.SyneNia.UKFSSTDriver.KFilterParam)
            ' The rows are chosen by the type of param, not by Engine, so the other engine's rows
            ' can be filled without switching.
            Dim bit As Integer = If(TypeOf param Is Global.SyneNia.UKFSSTDriver.KFTrackParam, 2, 1)
            For i As Integer = 0 To Names.Length - 1
                If (Engines(i) And bit) <> 0 Then
                    chkActive(i).Checked = CBool(CallByName(param, Names(i) & "Active", CallType.Get))
                    ' The "R" format round-trips, so GetParams parses back the same Double that
                    ' was shown.
                    txtValue(i).Text = CDbl(CallByName(param, Names(i), CallType.Get)).ToString("R")
                    txtStdDev(i).Text = CDbl(CallByName(param, Names(i) & "StdDev", CallType.Get)).ToString("R")
                End If
            Next
            chkFixFirst.Checked = param.FixFirst
            chkFixLast.Checked = param.FixLast
            ' This must be -1 to 3; any other value makes the ComboBox throw.
            cboVarFlag.SelectedIndex = param.VarFlag
            txtDerivativePenalty.Text = param.DerivativePenalty.ToString("R")
            txtNumParams.Text = param.NumParams.ToString()
            txtNegLogLike.Text = param.NegLogLike.ToString("R")
            txtMaxGradComp.Text = param.MaxGradComp.ToString("R")
            chkConverges.Checked = param.Converges
        End Sub

        Private Function EngineBit() As Integer
            ' The result is ANDed with an Engines mask. Mask 3 matches both engines (3 And 1 = 1,
            ' 3 And 2 = 2).
            Return If(mEngine = Global.SyneNia.UKFSSTDriver.KFilterParam.ENGINE_KFTRACK, 2, 1)
        End Function

        Private Sub ShowRows()
            stdHeader.Visible = Not mHideStdDev
            btnUseLast.Visible = mHideStdDev
            For i As Integer = 0 To Names.Length - 1
                For Each c As Control In rowControls(i)
                    ' With Engine 1, the VScale row gives 2 And 1 = 0 and is hidden. The StdDev
                    ' box is also hidden whenever HideStdDevCol is set.
                    c.Visible = (Engines(i) And EngineBit()) <> 0 AndAlso Not (mHideStdDev AndAlso c Is txtStdDev(i))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Cells go into columns 0 onward, and Nothing leaves a column empty. The last cell must be
        ''' a control, because it is given the leftover column span. The cells are returned so the
        ''' caller can keep the row's controls.
        ''' </summary>
        Private Function AddRow(ByVal ParamArray cells() As Control) As Control()
            ' The new row's index is the row count before it was added.
            Dim row As Integer = table.RowCount
            table.RowCount = row + 1
            table.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            For c As Integer = 0 To cells.Length - 1
                If cells(c) IsNot Nothing Then table.Controls.Add(cells(c), c, row)
            Next
            ' The last cell of a short row takes the rest of the row.
            table.SetColumnSpan(cells(cells.Length - 1), table.ColumnCount - cells.Length + 1)
            Return cells
        End Function

        ''' <summary>
        ''' This is Shared so that field initializers such as stdHeader can call it before the
        ''' constructor runs.
        ''' </summary>
        Private Shared Function Caption(ByVal text As String) As Label
            Return New Label With {.Text = text, .AutoSize = True, .Anchor = AnchorStyles.Left}
        End Function

    End Class

End Namespace
