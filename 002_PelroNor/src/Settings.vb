''' <summary>
''' Lets the user edit the export options kept in My.Settings. On load, each of the fourteen
''' settings fills its control: thirteen text boxes and one check box for GSI16SwapXY. OK writes
''' every control back to the same setting. Both handlers pair the same settings with the same
''' controls, so a new option needs a line in each.
''' </summary>
Public Class Settings
    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles Me.Load
        ScaleBox.Text = My.Settings.Scale
        LayerNameBox.Text = My.Settings.LayerName
        BlockNameBox.Text = My.Settings.BlockName
        TableTitleBox.Text = My.Settings.TableTitle
        IdHeaderBox.Text = My.Settings.IdHeader
        XHeaderBox.Text = My.Settings.XHeader
        YHeaderBox.Text = My.Settings.YHeader
        ZHeaderBox.Text = My.Settings.ZHeader
        TableStyleNameBox.Text = My.Settings.TableStyleName
        TableFileColumnsOrderBox.Text = My.Settings.TableFileColumnsOrder
        TableColumnsWidthBox.Text = My.Settings.TableColumnsWidth
        TableTextHeightBox.Text = My.Settings.TableTextHeight
        DelimiterBox.Text = My.Settings.Delimiter
        ' The only option shown as a check box state rather than as text.
        GSI16SwapXYBox.Checked = My.Settings.GSI16SwapXY
    End Sub

    ''' <summary>
    ''' OK stores the values in My.Settings and refreshes the copies that the commands read; Cancel
    ''' closes the dialog through its DialogResult and changes nothing.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        My.Settings.Scale = ScaleBox.Text
        My.Settings.LayerName = LayerNameBox.Text
        My.Settings.BlockName = BlockNameBox.Text
        My.Settings.TableTitle = TableTitleBox.Text
        My.Settings.IdHeader = IdHeaderBox.Text
        My.Settings.XHeader = XHeaderBox.Text
        My.Settings.YHeader = YHeaderBox.Text
        My.Settings.ZHeader = ZHeaderBox.Text
        My.Settings.TableStyleName = TableStyleNameBox.Text
        My.Settings.TableFileColumnsOrder = TableFileColumnsOrderBox.Text
        My.Settings.TableColumnsWidth = TableColumnsWidthBox.Text
        My.Settings.TableTextHeight = TableTextHeightBox.Text
        My.Settings.Delimiter = DelimiterBox.Text
        My.Settings.GSI16SwapXY = GSI16SwapXYBox.Checked
        ' Called only after all fourteen assignments, so the commands pick up every new value
        ' together rather than a mix of old and new.
        myCommands.ReadSettings()
    End Sub
End Class
