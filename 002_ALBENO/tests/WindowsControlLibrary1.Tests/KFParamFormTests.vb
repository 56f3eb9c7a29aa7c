Imports System.Windows.Forms
Imports Xunit
Imports SyneNia.UKFSSTDriver
Imports WindowsControlLibrary1.SyneNia.UKFSSTInterface

''' <summary>
''' No overview here because the file's first line of code has no number, so this comment only
''' covers the class itself.
''' </summary>
Public Class KFParamFormTests

    ' A parameter set whose every field differs from its default.
    Private Shared Function Distinct(ByVal p As KFilterParam) As KFilterParam
        ' i numbers every property in turn, so each Double gets its own value i + 0.125 (the third
        ' property gets 3.125, for example), each Boolean is flipped from the fresh instance's
        ' value, and properties of other types keep their defaults.
        Dim i As Integer = 0
        For Each prop In p.GetType().GetProperties()
            i += 1
            If prop.PropertyType Is GetType(Double) Then prop.SetValue(p, i + 0.125)
            If prop.PropertyType Is GetType(Boolean) Then prop.SetValue(p, Not CBool(prop.GetValue(p)))
        Next
        ' These two are set after the loop, so they hold these values whatever the loop wrote to
        ' them.
        p.NumParams = 7
        p.VarFlag = KFilterParam.DAILY
        Return p
    End Function

    <Theory>
    <InlineData(1, GetType(UKFSSTParams))>
    <InlineData(2, GetType(KFTrackParam))>
    Public Sub SetFromParamThenGetParamsGivesBackEveryValue(ByVal engine As Integer, ByVal kind As Type)
        Using f As New KFParamForm()
            f.Engine = engine
            ' Activator needs a parameterless constructor on both parameter types.
            Dim given As KFilterParam = Distinct(CType(Activator.CreateInstance(kind), KFilterParam))
            f.SetFromParam(given)
            Dim back As KFilterParam = f.GetParams()
            Assert.IsType(kind, back)
            For Each prop In kind.GetProperties()
                ' Equals compares the boxed values, so a Double must come back exactly; the
                ' property name labels a failure.
                Assert.True(Equals(prop.GetValue(given), prop.GetValue(back)), prop.Name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub EditsReachGetParamsAndTheButtonAsksForTheLastOutput()
        Using form As New Form(), f As New KFParamForm()
            f.Dock = DockStyle.Fill
            form.Controls.Add(f)
            f.HideStdDevCol = True
            f.Engine = 2
            ' Showing the form lets Visible reflect the layout chosen by Engine and HideStdDevCol,
            ' because a control on a hidden form always reports Visible as False.
            form.Show()
            Assert.True(f.Controls.Find("txtVScale", True)(0).Visible)
            Assert.False(f.Controls.Find("txtBSST", True)(0).Visible)
            Assert.False(f.Controls.Find("txtDStdDev", True)(0).Visible)
            f.Controls.Find("txtD", True)(0).Text = "345.5"
            CType(f.Controls.Find("chkSX", True)(0), CheckBox).Checked = False
            ' The assert below relies on index 3 of the variance list mapping to
            ' KFilterParam.SPECIFIED.
            CType(f.Controls.Find("cboVarFlag", True)(0), ComboBox).SelectedIndex = 3
            Dim p As KFTrackParam = CType(f.GetParams(), KFTrackParam)
            Assert.Equal(345.5, p.D)
            Assert.False(p.SXActive)
            Assert.Equal(KFilterParam.SPECIFIED, p.VarFlag)
            Dim asked As Integer = 0
            AddHandler f.UseLastOutput, Sub(s, e) asked += 1
            Dim useLast As Button = CType(f.Controls.Find("btnUseLastOutput", True)(0), Button)
            useLast.PerformClick()
            Assert.Equal(1, asked)
            ' Returned parameters, shown with their std. dev., take no "Start from last output".
            f.HideStdDevCol = False
            Assert.False(useLast.Visible)
        End Using
    End Sub

End Class
