Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class ayurveda_ayurvedahome_aspx
        Inherits Global.AV_AyurvedaHome
        Implements System.Web.SessionState.IRequiresSessionState

        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/Ayurveda/AyurvedaHome.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                Dim dependencies As String() = New String(7) {}
                dependencies(0) = "~/Ayurveda/AyurvedaHome.aspx"
                dependencies(1) = "~/Ayurveda/AyurvedaMaster.master"
                dependencies(2) = "~/Ayurveda/AyurvedaMaster.master.vb"
                dependencies(3) = "~/UIComponents/Alerts.ascx"
                dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
                dependencies(5) = "~/UIComponents/ToolBar.ascx"
                dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
                dependencies(7) = "~/Ayurveda/AyurvedaHome.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 4384, True))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtSelectedDate() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            txtSelectedDate = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "txtSelectedDate"
            ctrl.Value = ""
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlchkSelectAllMachines() As HtmlInputCheckBox
            Dim ctrl As New HtmlInputCheckBox()
            chkSelectAllMachines = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "checkbox")
            ctrl.ID = "chkSelectAllMachines"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "color: rgb(2, 162, 252);" & vbCrLf & "                                vertical-align: Middle; margin-left: 5px;")
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "selallclass")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control3(ByVal __ctrl As TableItemStyle)
            __ctrl.CssClass = "grdAltItemStyle DocRow"
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control4(ByVal __ctrl As TableItemStyle)
            __ctrl.CssClass = "grdItemStyle DocRow"
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control5(ByVal __ctrl As TableItemStyle)
            __ctrl.CssClass = "grdHeader"
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As BoundColumn
            Dim column As New BoundColumn()
            column.Visible = False
            column.DataField = "EQ_CODE"
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As HtmlInputCheckBox
            Dim ctrl As New HtmlInputCheckBox()
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "checkbox")
            ctrl.ID = "chkMachine"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "chkMachine Selectable")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "txtMachineCode"
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control11
            Return ctrl
        End Function

        Public Sub __DataBinding__control11(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim container As DataGridItem
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            container = CType(target.BindingContainer, DataGridItem)
            target.Value = System.Convert.ToString(DataBinder.Eval(container, "DataItem.EQ_CODE"), System.Globalization.CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control9(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                "))
            parser.AddParsedSubObject(Me.__BuildControl__control10())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                                                "))
            parser.AddParsedSubObject(Me.__BuildControl__control11())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control12(ByVal __ctrl As TableItemStyle)
            __ctrl.Width = New Unit(12.0R, UnitType.Pixel)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control13(ByVal __ctrl As TableItemStyle)
            __ctrl.HorizontalAlign = HorizontalAlign.Right
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As TemplateColumn
            Dim column As New TemplateColumn()
            column.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control9))
            Me.__BuildControl__control12(column.HeaderStyle)
            Me.__BuildControl__control13(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control14() As BoundColumn
            Dim column As New BoundColumn()
            column.DataField = "EQ_NAME"
            column.ItemStyle.CssClass = "DocName"
            column.HeaderText = "Machine"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control6(ByVal __ctrl As DataGridColumnCollection)
            __ctrl.Add(Me.__BuildControl__control7())
            __ctrl.Add(Me.__BuildControl__control8())
            __ctrl.Add(Me.__BuildControl__control14())
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlgrdMachines() As DataGrid
            Dim grid As New DataGrid()
            grdMachines = grid
            grid.TemplateControl = Me
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "grdMachines"
            grid.TabIndex = 1
            grid.CssClass = "grdDetails"
            grid.AutoGenerateColumns = False
            Me.__BuildControl__control3(grid.AlternatingItemStyle)
            Me.__BuildControl__control4(grid.ItemStyle)
            Me.__BuildControl__control5(grid.HeaderStyle)
            Me.__BuildControl__control6(grid.Columns)
            Return grid
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4384, 145, True))
            parser.AddParsedSubObject(Me.__BuildControlchkSelectAllMachines())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4529, 118, True))
            parser.AddParsedSubObject(Me.__BuildControlgrdMachines())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </div>" & vbCrLf & "                        </div>" & vbCrLf & "                    "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel1() As UpdatePanel
            Dim panel As New UpdatePanel()
            UpdatePanel1 = panel
            panel.TemplateControl = Me
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control2))
            panel.ID = "UpdatePanel1"
            Return panel
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control15() As ListItem
            Dim item As New ListItem()
            item.Value = "1"
            item.Text = "1"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control16() As ListItem
            Dim item As New ListItem()
            item.Value = "2"
            item.Selected = True
            item.Text = "2"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control17() As ListItem
            Dim item As New ListItem()
            item.Value = "3"
            item.Text = "3"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control18() As ListItem
            Dim item As New ListItem()
            item.Value = "4"
            item.Text = "4"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control19() As ListItem
            Dim item As New ListItem()
            item.Value = "5"
            item.Text = "5"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control20() As ListItem
            Dim item As New ListItem()
            item.Value = "6"
            item.Text = "6"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control21() As ListItem
            Dim item As New ListItem()
            item.Value = "7"
            item.Text = "7"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcmbNoMachines() As HtmlSelect
            Dim combo As New HtmlSelect()
            cmbNoMachines = combo
            combo.TemplateControl = Me
            combo.ID = "cmbNoMachines"
            CType(combo, IAttributeAccessor).SetAttribute("class", "ComboBoxStyle")
            CType(combo, IAttributeAccessor).SetAttribute("style", "width: 45px;")
            combo.ClientIDMode = ClientIDMode.Static
            Dim parser As IParserAccessor = combo
            parser.AddParsedSubObject(Me.__BuildControl__control15())
            parser.AddParsedSubObject(Me.__BuildControl__control16())
            parser.AddParsedSubObject(Me.__BuildControl__control17())
            parser.AddParsedSubObject(Me.__BuildControl__control18())
            parser.AddParsedSubObject(Me.__BuildControl__control19())
            parser.AddParsedSubObject(Me.__BuildControl__control20())
            parser.AddParsedSubObject(Me.__BuildControl__control21())
            Return combo
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent2(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(Me.__BuildControltxtSelectedDate())
            parser.AddParsedSubObject(Me.__BuildControlUpdatePanel1())
            parser.AddParsedSubObject(Me.__BuildControlcmbNoMachines())
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__RenderContent2))
        End Sub

        Private Sub __RenderContent2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            Me.WriteUTF8ResourceString(__w, 4647, 138, True)
            __w.Write(System.DateTime.Today.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            __w.Write("' />" & vbCrLf & "            ")
            parameterContainer.Controls(0).RenderControl(__w)
            __w.Write(vbCrLf & "            <input type=""hidden"" id=""txtScreenView"" value=""DAY"" />" & vbCrLf & "            <div id=""DoctorsListDiv"" style="""">" & vbCrLf & "                ")
            parameterContainer.Controls(1).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 4785, 409, True)
            parameterContainer.Controls(2).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 5194, 31, True)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As ayurveda_ayurvedahome_aspx)
            __ctrl.Title = ""
            __ctrl.MasterPageFile = "~/Ayurveda/AyurvedaMaster.master"
            Me.InitializeCulture()
            Me.AddContentTemplate("head", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Me.AddContentTemplate("ContentPlaceHolder1", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent2)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            Me.Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1532186125
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class

End Namespace
