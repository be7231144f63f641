Partial Public Class LayoutBoletoEnvelope
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the report designer
    'It can be modified using the report designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        XrLabel120.Multiline = True
        XrLabel120.Name = "XrLabel120"
        XrLabel120.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel120.SizeF = New System.Drawing.SizeF(1067.968!, 28.93884!)
        XrLabel120.StylePriority.UseBorders = False
        XrLabel120.StylePriority.UseFont = False
        XrLabel120.StylePriority.UseTextAlignment = False
        XrLabel120.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel80
        '
        XrLabel80.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel80.Dpi = 254.0!
        XrLabel80.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel80.LocationFloat = New DevExpress.Utils.PointFloat(11.00001!, 8.000896!)
        XrLabel80.Name = "XrLabel80"
        XrLabel80.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel80.SizeF = New System.Drawing.SizeF(95.90688!, 28.9388!)
        XrLabel80.StylePriority.UseBorders = False
        XrLabel80.StylePriority.UseFont = False
        XrLabel80.StylePriority.UseTextAlignment = False
        XrLabel80.Text = "Pagador:"
        XrLabel80.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel79
        '
        XrLabel79.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel79.Dpi = 254.0!
        XrLabel79.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.CnpjCpfCliente]")})
        XrLabel79.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel79.LocationFloat = New DevExpress.Utils.PointFloat(1174.875!, 8.000854!)
        XrLabel79.Name = "XrLabel79"
        XrLabel79.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel79.SizeF = New System.Drawing.SizeF(252.625!, 28.93884!)
        XrLabel79.StylePriority.UseBorders = False
        XrLabel79.StylePriority.UseFont = False
        XrLabel79.StylePriority.UseTextAlignment = False
        XrLabel79.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel30
        '
        XrLabel30.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel30.Dpi = 254.0!
        XrLabel30.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'Chave: ' + [ChaveCliente]")})
        XrLabel30.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel30.LocationFloat = New DevExpress.Utils.PointFloat(1439.5!, 8.000854!)
        XrLabel30.Name = "XrLabel30"
        XrLabel30.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel30.SizeF = New System.Drawing.SizeF(273.4204!, 28.93884!)
        XrLabel30.StylePriority.UseBorders = False
        XrLabel30.StylePriority.UseFont = False
        XrLabel30.StylePriority.UseTextAlignment = False
        XrLabel30.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel31
        '
        XrLabel31.AutoWidth = True
        XrLabel31.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel31.CanShrink = True
        XrLabel31.Dpi = 254.0!
        XrLabel31.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'Pagador: ' + [Sacado]" & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(9))})
        XrLabel31.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel31.LocationFloat = New DevExpress.Utils.PointFloat(106.9069!, 8.000854!)
        XrLabel31.Multiline = True
        XrLabel31.Name = "XrLabel31"
        XrLabel31.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel31.SizeF = New System.Drawing.SizeF(1067.968!, 28.93884!)
        XrLabel31.StylePriority.UseBorders = False
        XrLabel31.StylePriority.UseFont = False
        XrLabel31.StylePriority.UseTextAlignment = False
        XrLabel31.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel32
        '
        XrLabel32.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel32.Dpi = 254.0!
        XrLabel32.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel32.LocationFloat = New DevExpress.Utils.PointFloat(9.000177!, 65.87854!)
        XrLabel32.Name = "XrLabel32"
        XrLabel32.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel32.SizeF = New System.Drawing.SizeF(178.2378!, 28.9388!)
        XrLabel32.StylePriority.UseBorders = False
        XrLabel32.StylePriority.UseFont = False
        XrLabel32.StylePriority.UseTextAlignment = False
        XrLabel32.Text = "Sacador/Avalista:"
        XrLabel32.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel11
        '
        XrPanel11.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        XrPanel11.CanGrow = False
        XrPanel11.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel33})
        XrPanel11.Dpi = 254.0!
        XrPanel11.LocationFloat = New DevExpress.Utils.PointFloat(387.9998!, 763.1584!)
        XrPanel11.Name = "XrPanel11"
        XrPanel11.SizeF = New System.Drawing.SizeF(169.9999!, 79.0!)
        XrPanel11.StylePriority.UseBorders = False
        '
        'XrLabel33
        '
        XrLabel33.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel33.Dpi = 254.0!
        XrLabel33.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoBanco]")})
        XrLabel33.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel33.LocationFloat = New DevExpress.Utils.PointFloat(4.0!, 19.0!)
        XrLabel33.Name = "XrLabel33"
        XrLabel33.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel33.SizeF = New System.Drawing.SizeF(163.0!, 49.99999!)
        XrLabel33.StylePriority.UseBorders = False
        XrLabel33.StylePriority.UseFont = False
        XrLabel33.StylePriority.UseTextAlignment = False
        XrLabel33.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrPanel12
        '
        XrPanel12.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel12.CanGrow = False
        XrPanel12.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel34, XrLabel35})
        XrPanel12.Dpi = 254.0!
        XrPanel12.LocationFloat = New DevExpress.Utils.PointFloat(0.5000114!, 1047.159!)
        XrPanel12.Name = "XrPanel12"
        XrPanel12.SizeF = New System.Drawing.SizeF(239.5!, 60.00018!)
        XrPanel12.StylePriority.UseBorders = False
        '
        'XrLabel34
        '
        XrLabel34.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel34.Dpi = 254.0!
        XrLabel34.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UsoBanco]")})
        XrLabel34.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel34.LocationFloat = New DevExpress.Utils.PointFloat(11.0!, 28.24975!)
        XrLabel34.Name = "XrLabel34"
        XrLabel34.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel34.SizeF = New System.Drawing.SizeF(204.0!, 22.0!)
        XrLabel34.StylePriority.UseBorders = False
        XrLabel34.StylePriority.UseFont = False
        XrLabel34.StylePriority.UseTextAlignment = False
        XrLabel34.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel35
        '
        XrLabel35.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel35.Dpi = 254.0!
        XrLabel35.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel35.LocationFloat = New DevExpress.Utils.PointFloat(11.0!, 3.750199!)
        XrLabel35.Name = "XrLabel35"
        XrLabel35.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel35.SizeF = New System.Drawing.SizeF(214.7915!, 22.0!)
        XrLabel35.StylePriority.UseBorders = False
        XrLabel35.StylePriority.UseFont = False
        XrLabel35.StylePriority.UseTextAlignment = False
        XrLabel35.Text = "Uso do Banco"
        XrLabel35.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel14
        '
        XrPanel14.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel14.CanGrow = False
        XrPanel14.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel36, XrLabel37})
        XrPanel14.Dpi = 254.0!
        XrPanel14.LocationFloat = New DevExpress.Utils.PointFloat(0.5000114!, 987.1594!)
        XrPanel14.Name = "XrPanel14"
        XrPanel14.SizeF = New System.Drawing.SizeF(239.4997!, 60.00006!)
        XrPanel14.StylePriority.UseBorders = False
        '
        'XrLabel36
        '
        XrLabel36.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel36.Dpi = 254.0!
        XrLabel36.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Emissao]")})
        XrLabel36.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel36.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 27.24975!)
        XrLabel36.Name = "XrLabel36"
        XrLabel36.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel36.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel36.StylePriority.UseBorders = False
        XrLabel36.StylePriority.UseFont = False
        XrLabel36.StylePriority.UseTextAlignment = False
        XrLabel36.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel36.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel37
        '
        XrLabel37.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel37.Dpi = 254.0!
        XrLabel37.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(8.999759!, 2.750183!)
        XrLabel37.Name = "XrLabel37"
        XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel37.SizeF = New System.Drawing.SizeF(227.0299!, 22.00006!)
        XrLabel37.StylePriority.UseBorders = False
        XrLabel37.StylePriority.UseFont = False
        XrLabel37.StylePriority.UseTextAlignment = False
        XrLabel37.Text = "Data do Documento"
        XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel15
        '
        XrPanel15.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel15.CanGrow = False
        XrPanel15.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel38, XrLabel39, XrLabel40})
        XrPanel15.Dpi = 254.0!
        XrPanel15.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 892.1589!)
        XrPanel15.Name = "XrPanel15"
        XrPanel15.SizeF = New System.Drawing.SizeF(1431.0!, 95.0!)
        XrPanel15.StylePriority.UseBorders = False
        '
        'XrLabel38
        '
        XrLabel38.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel38.Dpi = 254.0!
        XrLabel38.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnderecoCedente]")})
        XrLabel38.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel38.LocationFloat = New DevExpress.Utils.PointFloat(22.49994!, 55.82367!)
        XrLabel38.Name = "XrLabel38"
        XrLabel38.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel38.SizeF = New System.Drawing.SizeF(1388.0!, 22.0!)
        XrLabel38.StylePriority.UseBorders = False
        XrLabel38.StylePriority.UseFont = False
        XrLabel38.StylePriority.UseTextAlignment = False
        XrLabel38.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel39
        '
        XrLabel39.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel39.Dpi = 254.0!
        XrLabel39.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Cedente]")})
        XrLabel39.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel39.LocationFloat = New DevExpress.Utils.PointFloat(22.49994!, 32.82367!)
        XrLabel39.Name = "XrLabel39"
        XrLabel39.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel39.SizeF = New System.Drawing.SizeF(1388.0!, 22.0!)
        XrLabel39.StylePriority.UseBorders = False
        XrLabel39.StylePriority.UseFont = False
        XrLabel39.StylePriority.UseTextAlignment = False
        XrLabel39.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel40
        '
        XrLabel40.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel40.Dpi = 254.0!
        XrLabel40.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel40.LocationFloat = New DevExpress.Utils.PointFloat(5.999993!, 1.484741!)
        XrLabel40.Name = "XrLabel40"
        XrLabel40.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel40.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel40.StylePriority.UseBorders = False
        XrLabel40.StylePriority.UseFont = False
        XrLabel40.Text = "Beneficiário"
        '
        'XrPanel16
        '
        XrPanel16.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel16.CanGrow = False
        XrPanel16.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel41, XrLabel42})
        XrPanel16.Dpi = 254.0!
        XrPanel16.LocationFloat = New DevExpress.Utils.PointFloat(239.9997!, 1047.159!)
        XrPanel16.Name = "XrPanel16"
        XrPanel16.SizeF = New System.Drawing.SizeF(240.0!, 59.99957!)
        XrPanel16.StylePriority.UseBorders = False
        '
        'XrLabel41
        '
        XrLabel41.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel41.Dpi = 254.0!
        XrLabel41.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CarteiraTipoCobranca]")})
        XrLabel41.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel41.LocationFloat = New DevExpress.Utils.PointFloat(11.64076!, 27.0002!)
        XrLabel41.Name = "XrLabel41"
        XrLabel41.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel41.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel41.StylePriority.UseBorders = False
        XrLabel41.StylePriority.UseFont = False
        XrLabel41.StylePriority.UseTextAlignment = False
        XrLabel41.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel42
        '
        XrLabel42.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel42.Dpi = 254.0!
        XrLabel42.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel42.LocationFloat = New DevExpress.Utils.PointFloat(11.64076!, 3.750225!)
        XrLabel42.Name = "XrLabel42"
        XrLabel42.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel42.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel42.StylePriority.UseBorders = False
        XrLabel42.StylePriority.UseFont = False
        XrLabel42.StylePriority.UseTextAlignment = False
        XrLabel42.Text = "Carteira"
        XrLabel42.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel17
        '
        XrPanel17.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel17.CanGrow = False
        XrPanel17.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel43, XrLabel44})
        XrPanel17.Dpi = 254.0!
        XrPanel17.LocationFloat = New DevExpress.Utils.PointFloat(479.9996!, 1047.159!)
        XrPanel17.Name = "XrPanel17"
        XrPanel17.SizeF = New System.Drawing.SizeF(209.9999!, 59.99988!)
        XrPanel17.StylePriority.UseBorders = False
        '
        'XrLabel43
        '
        XrLabel43.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel43.Dpi = 254.0!
        XrLabel43.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel43.LocationFloat = New DevExpress.Utils.PointFloat(15.42481!, 27.74979!)
        XrLabel43.Name = "XrLabel43"
        XrLabel43.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel43.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel43.StylePriority.UseBorders = False
        XrLabel43.StylePriority.UseFont = False
        XrLabel43.StylePriority.UseTextAlignment = False
        XrLabel43.Text = "R$"
        XrLabel43.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel44
        '
        XrLabel44.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel44.Dpi = 254.0!
        XrLabel44.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel44.LocationFloat = New DevExpress.Utils.PointFloat(15.4248!, 4.500694!)
        XrLabel44.Name = "XrLabel44"
        XrLabel44.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel44.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel44.StylePriority.UseBorders = False
        XrLabel44.StylePriority.UseFont = False
        XrLabel44.StylePriority.UseTextAlignment = False
        XrLabel44.Text = "Especie Moeda"
        XrLabel44.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel18
        '
        XrPanel18.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel18.CanGrow = False
        XrPanel18.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel45})
        XrPanel18.Dpi = 254.0!
        XrPanel18.LocationFloat = New DevExpress.Utils.PointFloat(689.9999!, 1047.159!)
        XrPanel18.Name = "XrPanel18"
        XrPanel18.SizeF = New System.Drawing.SizeF(310.0!, 59.99994!)
        XrPanel18.StylePriority.UseBorders = False
        '
        'XrLabel45
        '
        XrLabel45.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel45.CanGrow = False
        XrLabel45.Dpi = 254.0!
        XrLabel45.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel45.LocationFloat = New DevExpress.Utils.PointFloat(9.424738!, 4.000134!)
        XrLabel45.Name = "XrLabel45"
        XrLabel45.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel45.SizeF = New System.Drawing.SizeF(260.7722!, 22.00012!)
        XrLabel45.StylePriority.UseBorders = False
        XrLabel45.StylePriority.UseFont = False
        XrLabel45.StylePriority.UseTextAlignment = False
        XrLabel45.Text = "Quantidade Moeda"
        XrLabel45.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel45.WordWrap = False
        '
        'XrPanel19
        '
        XrPanel19.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel19.CanGrow = False
        XrPanel19.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel46})
        XrPanel19.Dpi = 254.0!
        XrPanel19.LocationFloat = New DevExpress.Utils.PointFloat(999.9998!, 1047.159!)
        XrPanel19.Name = "XrPanel19"
        XrPanel19.SizeF = New System.Drawing.SizeF(431.0001!, 59.99994!)
        XrPanel19.StylePriority.UseBorders = False
        '
        'XrLabel46
        '
        XrLabel46.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel46.CanGrow = False
        XrLabel46.Dpi = 254.0!
        XrLabel46.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel46.LocationFloat = New DevExpress.Utils.PointFloat(17.14435!, 4.0!)
        XrLabel46.Name = "XrLabel46"
        XrLabel46.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel46.SizeF = New System.Drawing.SizeF(260.7722!, 22.00012!)
        XrLabel46.StylePriority.UseBorders = False
        XrLabel46.StylePriority.UseFont = False
        XrLabel46.StylePriority.UseTextAlignment = False
        XrLabel46.Text = "Valor"
        XrLabel46.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel46.WordWrap = False
        '
        'XrPanel20
        '
        XrPanel20.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel20.CanGrow = False
        XrPanel20.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel47, XrLabel48})
        XrPanel20.Dpi = 254.0!
        XrPanel20.LocationFloat = New DevExpress.Utils.PointFloat(239.9997!, 987.1591!)
        XrPanel20.Name = "XrPanel20"
        XrPanel20.SizeF = New System.Drawing.SizeF(340.0!, 59.99988!)
        XrPanel20.StylePriority.UseBorders = False
        '
        'XrLabel47
        '
        XrLabel47.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel47.CanGrow = False
        XrLabel47.Dpi = 254.0!
        XrLabel47.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NumeroDocumento]")})
        XrLabel47.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel47.LocationFloat = New DevExpress.Utils.PointFloat(22.64074!, 27.2495!)
        XrLabel47.Name = "XrLabel47"
        XrLabel47.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel47.SizeF = New System.Drawing.SizeF(297.3593!, 22.0!)
        XrLabel47.StylePriority.UseBorders = False
        XrLabel47.StylePriority.UseFont = False
        XrLabel47.StylePriority.UseTextAlignment = False
        XrLabel47.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        XrLabel47.WordWrap = False
        '
        'XrLabel48
        '
        XrLabel48.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel48.Dpi = 254.0!
        XrLabel48.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel48.LocationFloat = New DevExpress.Utils.PointFloat(11.64076!, 2.750225!)
        XrLabel48.Name = "XrLabel48"
        XrLabel48.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel48.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel48.StylePriority.UseBorders = False
        XrLabel48.StylePriority.UseFont = False
        XrLabel48.StylePriority.UseTextAlignment = False
        XrLabel48.Text = "N° Documento"
        XrLabel48.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel21
        '
        XrPanel21.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel21.CanGrow = False
        XrPanel21.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel49, XrLabel50})
        XrPanel21.Dpi = 254.0!
        XrPanel21.LocationFloat = New DevExpress.Utils.PointFloat(579.9997!, 987.1588!)
        XrPanel21.Name = "XrPanel21"
        XrPanel21.SizeF = New System.Drawing.SizeF(260.0!, 60.00018!)
        XrPanel21.StylePriority.UseBorders = False
        '
        'XrLabel49
        '
        XrLabel49.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel49.Dpi = 254.0!
        XrLabel49.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Especie]")})
        XrLabel49.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel49.LocationFloat = New DevExpress.Utils.PointFloat(16.0!, 26.00006!)
        XrLabel49.Name = "XrLabel49"
        XrLabel49.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel49.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel49.StylePriority.UseBorders = False
        XrLabel49.StylePriority.UseFont = False
        XrLabel49.StylePriority.UseTextAlignment = False
        XrLabel49.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel50
        '
        XrLabel50.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel50.CanGrow = False
        XrLabel50.Dpi = 254.0!
        XrLabel50.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel50.LocationFloat = New DevExpress.Utils.PointFloat(16.0!, 2.750225!)
        XrLabel50.Name = "XrLabel50"
        XrLabel50.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel50.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel50.StylePriority.UseBorders = False
        XrLabel50.StylePriority.UseFont = False
        XrLabel50.StylePriority.UseTextAlignment = False
        XrLabel50.Text = "Esp. Doc."
        XrLabel50.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel50.WordWrap = False
        '
        'XrPanel22
        '
        XrPanel22.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel22.CanGrow = False
        XrPanel22.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel51, XrLabel52})
        XrPanel22.Dpi = 254.0!
        XrPanel22.LocationFloat = New DevExpress.Utils.PointFloat(839.9999!, 987.1591!)
        XrPanel22.Name = "XrPanel22"
        XrPanel22.SizeF = New System.Drawing.SizeF(240.0!, 60.0!)
        XrPanel22.StylePriority.UseBorders = False
        '
        'XrLabel51
        '
        XrLabel51.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel51.Dpi = 254.0!
        XrLabel51.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Aceite] = 'N', 'Não', 'Sim')")})
        XrLabel51.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel51.LocationFloat = New DevExpress.Utils.PointFloat(17.0!, 27.24979!)
        XrLabel51.Name = "XrLabel51"
        XrLabel51.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel51.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel51.StylePriority.UseBorders = False
        XrLabel51.StylePriority.UseFont = False
        XrLabel51.StylePriority.UseTextAlignment = False
        XrLabel51.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel52
        '
        XrLabel52.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel52.Dpi = 254.0!
        XrLabel52.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel52.LocationFloat = New DevExpress.Utils.PointFloat(17.0!, 2.75024!)
        XrLabel52.Name = "XrLabel52"
        XrLabel52.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel52.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel52.StylePriority.UseBorders = False
        XrLabel52.StylePriority.UseFont = False
        XrLabel52.StylePriority.UseTextAlignment = False
        XrLabel52.Text = "Aceite"
        XrLabel52.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel23
        '
        XrPanel23.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel23.CanGrow = False
        XrPanel23.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel53, XrLabel54})
        XrPanel23.Dpi = 254.0!
        XrPanel23.LocationFloat = New DevExpress.Utils.PointFloat(1080.0!, 987.1591!)
        XrPanel23.Name = "XrPanel23"
        XrPanel23.SizeF = New System.Drawing.SizeF(351.0!, 60.0!)
        XrPanel23.StylePriority.UseBorders = False
        '
        'XrLabel53
        '
        XrLabel53.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel53.Dpi = 254.0!
        XrLabel53.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Emissao]")})
        XrLabel53.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel53.LocationFloat = New DevExpress.Utils.PointFloat(181.1895!, 28.2495!)
        XrLabel53.Name = "XrLabel53"
        XrLabel53.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel53.SizeF = New System.Drawing.SizeF(159.8106!, 22.0!)
        XrLabel53.StylePriority.UseBorders = False
        XrLabel53.StylePriority.UseFont = False
        XrLabel53.StylePriority.UseTextAlignment = False
        XrLabel53.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        XrLabel53.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel54
        '
        XrLabel54.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel54.Dpi = 254.0!
        XrLabel54.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel54.LocationFloat = New DevExpress.Utils.PointFloat(15.99982!, 2.750199!)
        XrLabel54.Name = "XrLabel54"
        XrLabel54.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel54.SizeF = New System.Drawing.SizeF(266.878!, 22.00018!)
        XrLabel54.StylePriority.UseBorders = False
        XrLabel54.StylePriority.UseFont = False
        XrLabel54.StylePriority.UseTextAlignment = False
        XrLabel54.Text = "Dt. Proc."
        XrLabel54.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel24
        '
        XrPanel24.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrPanel24.CanGrow = False
        XrPanel24.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel56})
        XrPanel24.Dpi = 254.0!
        XrPanel24.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1284.658!)
        XrPanel24.Name = "XrPanel24"
        XrPanel24.SizeF = New System.Drawing.SizeF(446.5001!, 60.0!)
        XrPanel24.StylePriority.UseBorders = False
        '
        'XrLabel56
        '
        XrLabel56.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel56.Dpi = 254.0!
        XrLabel56.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel56.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel56.Name = "XrLabel56"
        XrLabel56.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel56.SizeF = New System.Drawing.SizeF(313.9996!, 21.0!)
        XrLabel56.StylePriority.UseBorders = False
        XrLabel56.StylePriority.UseFont = False
        XrLabel56.Text = "(=) Valor Cobrado"
        '
        'XrPanel25
        '
        XrPanel25.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrPanel25.CanGrow = False
        XrPanel25.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel58})
        XrPanel25.Dpi = 254.0!
        XrPanel25.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1234.658!)
        XrPanel25.Name = "XrPanel25"
        XrPanel25.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        XrPanel25.StylePriority.UseBorders = False
        '
        'XrLabel58
        '
        XrLabel58.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel58.Dpi = 254.0!
        XrLabel58.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel58.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel58.Name = "XrLabel58"
        XrLabel58.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel58.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel58.StylePriority.UseBorders = False
        XrLabel58.StylePriority.UseFont = False
        XrLabel58.Text = "(+) Outros Acrescimos"
        '
        'XrPanel26
        '
        XrPanel26.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrPanel26.CanGrow = False
        XrPanel26.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel59})
        XrPanel26.Dpi = 254.0!
        XrPanel26.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1184.658!)
        XrPanel26.Name = "XrPanel26"
        XrPanel26.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        XrPanel26.StylePriority.UseBorders = False
        '
        'XrLabel59
        '
        XrLabel59.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel59.Dpi = 254.0!
        XrLabel59.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel59.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel59.Name = "XrLabel59"
        XrLabel59.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel59.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel59.StylePriority.UseBorders = False
        XrLabel59.StylePriority.UseFont = False
        XrLabel59.Text = "(+) Mora/Multa/Juros"
        '
        'XrPanel27
        '
        XrPanel27.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrPanel27.CanGrow = False
        XrPanel27.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel60})
        XrPanel27.Dpi = 254.0!
        XrPanel27.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1134.658!)
        XrPanel27.Name = "XrPanel27"
        XrPanel27.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        XrPanel27.StylePriority.UseBorders = False
        '
        'XrLabel60
        '
        XrLabel60.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel60.Dpi = 254.0!

    End Sub

End Class
