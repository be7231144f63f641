Partial Class LayoutBoletoEnvelope
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the DevExpress Report Designer
    'It can be modified using the DevExpress Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Detail = New DevExpress.XtraReports.UI.DetailBand()
        XrPanel13 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel55 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel57 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel121 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel122 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel123 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel76 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel75 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel74 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel73 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel72 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel71 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel1 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel7 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel9 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel77 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel24 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel25 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel26 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel27 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel28 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel29 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel10 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel120 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel80 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel79 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel30 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel31 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel32 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel11 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel33 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel12 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel34 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel35 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel14 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel36 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel15 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel38 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel39 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel40 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel16 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel41 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel42 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel17 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel43 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel44 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel18 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel45 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel19 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel46 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel20 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel47 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel48 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel21 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel49 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel50 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel22 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel51 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel52 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel23 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel53 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel54 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel24 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel56 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel25 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel58 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel26 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel59 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel27 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel60 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel28 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel62 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel29 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel63 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel64 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel30 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel65 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel66 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel31 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel67 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel68 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel32 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel69 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel70 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel33 = New DevExpress.XtraReports.UI.XRPanel()
        XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        XrBarCode1 = New DevExpress.XtraReports.UI.XRBarCode()
        XrPanel58 = New DevExpress.XtraReports.UI.XRPanel()
        XrPictureBox3 = New DevExpress.XtraReports.UI.XRPictureBox()
        XrPanel57 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel118 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel119 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel56 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel116 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel117 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel55 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel114 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel115 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel54 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel112 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel113 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel53 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel111 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel52 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel110 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel51 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel109 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel50 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel108 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel49 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel107 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel48 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel105 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel106 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel47 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel103 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel104 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel46 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel101 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel102 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel45 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel99 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel100 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel44 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel98 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel43 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel97 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel42 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel95 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel96 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel41 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel93 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel94 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel40 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel90 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel91 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel92 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel39 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel87 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel89 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel38 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel85 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel86 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel36 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel61 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel3 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel18 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel19 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel78 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel2 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel37 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel84 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel5 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        XrPictureBox2 = New DevExpress.XtraReports.UI.XRPictureBox()
        XrPanel8 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel88 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel82 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel83 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel81 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel4 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel6 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        LabelNotaEletronica = New DevExpress.XtraReports.UI.CalculatedField()
        PixCopiaCola = New DevExpress.XtraReports.UI.CalculatedField()
        pixEmv = New DevExpress.XtraReports.UI.CalculatedField()
        BoletoDataSource = New DevExpress.DataAccess.ObjectBinding.ObjectDataSource(components)
        XrPictureBox4 = New DevExpress.XtraReports.UI.XRPictureBox()
        CType(BoletoDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrPanel13, XrLabel76, XrLabel75, XrLabel74, XrLabel73, XrLabel72, XrLabel71, XrPanel1, XrPanel7, XrPanel9, XrPanel10, XrPanel11, XrPanel12, XrPanel14, XrPanel15, XrPanel16, XrPanel17, XrPanel18, XrPanel19, XrPanel20, XrPanel21, XrPanel22, XrPanel23, XrPanel24, XrPanel25, XrPanel26, XrPanel27, XrPanel28, XrPanel29, XrPanel30, XrPanel31, XrPanel32, XrPanel33, XrBarCode1, XrPanel58, XrPanel57, XrPanel56, XrPanel55, XrPanel54, XrPanel53, XrPanel52, XrPanel51, XrPanel50, XrPanel49, XrPanel48, XrPanel47, XrPanel46, XrPanel45, XrPanel44, XrPanel43, XrPanel42, XrPanel41, XrPanel40, XrPanel39, XrPanel38, XrPanel36, XrPanel3, XrPanel2, XrPanel37, XrPanel5, XrPictureBox2, XrPanel8, XrLabel82, XrLabel83, XrLabel81, XrPanel4, XrPanel6, XrLabel16})
        Detail.Dpi = 254.0!
        Detail.HeightF = 2396.462!
        Detail.Name = "Detail"
        Detail.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        Detail.SnapLinePadding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel13
        '
        XrPanel13.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel13.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel1, XrLabel55, XrLabel57, XrLabel121, XrLabel122, XrLabel123})
        XrPanel13.Dpi = 254.0!
        XrPanel13.LocationFloat = New DevExpress.Utils.PointFloat(0.5001221!, 2133.169!)
        XrPanel13.Name = "XrPanel13"
        XrPanel13.SizeF = New System.Drawing.SizeF(1877.0!, 103.1827!)
        XrPanel13.StylePriority.UseBorders = False
        '
        'XrLabel1
        '
        XrLabel1.AutoWidth = True
        XrLabel1.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel1.CanShrink = True
        XrLabel1.Dpi = 254.0!
        XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnderecoSacado]" & Global.Microsoft.VisualBasic.ChrW(10))})
        XrLabel1.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(279.5434!, 36.93994!)
        XrLabel1.Multiline = True
        XrLabel1.Name = "XrLabel1"
        XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel1.SizeF = New System.Drawing.SizeF(895.3317!, 28.93872!)
        XrLabel1.StylePriority.UseBorders = False
        XrLabel1.StylePriority.UseFont = False
        XrLabel1.StylePriority.UseTextAlignment = False
        XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel55
        '
        XrLabel55.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel55.Dpi = 254.0!
        XrLabel55.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel55.LocationFloat = New DevExpress.Utils.PointFloat(101.3055!, 8.000977!)
        XrLabel55.Name = "XrLabel55"
        XrLabel55.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel55.SizeF = New System.Drawing.SizeF(178.2378!, 28.93872!)
        XrLabel55.StylePriority.UseBorders = False
        XrLabel55.StylePriority.UseFont = False
        XrLabel55.StylePriority.UseTextAlignment = False
        XrLabel55.Text = "Pagador:"
        XrLabel55.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel57
        '
        XrLabel57.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel57.Dpi = 254.0!
        XrLabel57.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.CnpjCpfCliente]")})
        XrLabel57.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel57.LocationFloat = New DevExpress.Utils.PointFloat(1174.875!, 8.000977!)
        XrLabel57.Name = "XrLabel57"
        XrLabel57.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel57.SizeF = New System.Drawing.SizeF(252.6251!, 28.93896!)
        XrLabel57.StylePriority.UseBorders = False
        XrLabel57.StylePriority.UseFont = False
        XrLabel57.StylePriority.UseTextAlignment = False
        XrLabel57.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel121
        '
        XrLabel121.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel121.Dpi = 254.0!
        XrLabel121.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'Chave: ' + [ChaveCliente]")})
        XrLabel121.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel121.LocationFloat = New DevExpress.Utils.PointFloat(1439.5!, 8.000854!)
        XrLabel121.Name = "XrLabel121"
        XrLabel121.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel121.SizeF = New System.Drawing.SizeF(273.4204!, 28.93884!)
        XrLabel121.StylePriority.UseBorders = False
        XrLabel121.StylePriority.UseFont = False
        XrLabel121.StylePriority.UseTextAlignment = False
        XrLabel121.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel122
        '
        XrLabel122.AutoWidth = True
        XrLabel122.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel122.CanShrink = True
        XrLabel122.Dpi = 254.0!
        XrLabel122.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sacado]" & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(9))})
        XrLabel122.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel122.LocationFloat = New DevExpress.Utils.PointFloat(279.5434!, 8.000977!)
        XrLabel122.Multiline = True
        XrLabel122.Name = "XrLabel122"
        XrLabel122.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel122.SizeF = New System.Drawing.SizeF(895.3315!, 28.93896!)
        XrLabel122.StylePriority.UseBorders = False
        XrLabel122.StylePriority.UseFont = False
        XrLabel122.StylePriority.UseTextAlignment = False
        XrLabel122.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel123
        '
        XrLabel123.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel123.Dpi = 254.0!
        XrLabel123.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel123.LocationFloat = New DevExpress.Utils.PointFloat(101.3055!, 65.87842!)
        XrLabel123.Name = "XrLabel123"
        XrLabel123.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel123.SizeF = New System.Drawing.SizeF(178.2378!, 28.93872!)
        XrLabel123.StylePriority.UseBorders = False
        XrLabel123.StylePriority.UseFont = False
        XrLabel123.StylePriority.UseTextAlignment = False
        XrLabel123.Text = "Beneficiário Final:"
        XrLabel123.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel76
        '
        XrLabel76.AutoWidth = True
        XrLabel76.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel76.CanShrink = True
        XrLabel76.Dpi = 254.0!
        XrLabel76.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais].[LogradouroEmpresa] + ' - ' + [DadosAdicionais].[BairroEmpresa]")})
        XrLabel76.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        XrLabel76.LocationFloat = New DevExpress.Utils.PointFloat(217.3589!, 66.4502!)
        XrLabel76.Multiline = True
        XrLabel76.Name = "XrLabel76"
        XrLabel76.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel76.SizeF = New System.Drawing.SizeF(1659.64!, 30.99999!)
        XrLabel76.StylePriority.UseBorders = False
        XrLabel76.StylePriority.UseFont = False
        XrLabel76.StylePriority.UseTextAlignment = False
        XrLabel76.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel75
        '
        XrLabel75.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel75.Dpi = 254.0!
        XrLabel75.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'FONE: ' + [DadosAdicionais].[TelefoneEmpresa] + ' - EMAIL: ' + [DadosAdicionais].[Em" &
                "ailEmpresa]")})
        XrLabel75.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        XrLabel75.LocationFloat = New DevExpress.Utils.PointFloat(217.3592!, 160.4502!)
        XrLabel75.Name = "XrLabel75"
        XrLabel75.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel75.SizeF = New System.Drawing.SizeF(1660.141!, 32.0!)
        XrLabel75.StylePriority.UseBorders = False
        XrLabel75.StylePriority.UseFont = False
        XrLabel75.StylePriority.UseTextAlignment = False
        XrLabel75.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel74
        '
        XrLabel74.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel74.Dpi = 254.0!
        XrLabel74.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel74.LocationFloat = New DevExpress.Utils.PointFloat(1208.992!, 1457.841!)
        XrLabel74.Multiline = True
        XrLabel74.Name = "XrLabel74"
        XrLabel74.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel74.SizeF = New System.Drawing.SizeF(668.008!, 32.87999!)
        XrLabel74.StylePriority.UseBorders = False
        XrLabel74.StylePriority.UseFont = False
        XrLabel74.StylePriority.UseTextAlignment = False
        XrLabel74.Text = "¯¯¯¯¯¯¯¯¯¯¯¯¯¯¯¯¯     Autenticação Mecânica    ¯¯¯¯¯¯¯¯"
        XrLabel74.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel73
        '
        XrLabel73.BorderColor = System.Drawing.Color.Gray
        XrLabel73.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        XrLabel73.CanGrow = False
        XrLabel73.Dpi = 254.0!
        XrLabel73.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel73.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 1490.721!)
        XrLabel73.Name = "XrLabel73"
        XrLabel73.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel73.SizeF = New System.Drawing.SizeF(1877.0!, 50.94897!)
        XrLabel73.StylePriority.UseBorderColor = False
        XrLabel73.StylePriority.UseBorders = False
        XrLabel73.StylePriority.UseFont = False
        XrLabel73.StylePriority.UseTextAlignment = False
        XrLabel73.Text = "Esta quitação só terá validade após o pagamento do cheque pelo banco sacado."
        XrLabel73.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel73.WordWrap = False
        '
        'XrLabel72
        '
        XrLabel72.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel72.Dpi = 254.0!
        XrLabel72.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel72.LocationFloat = New DevExpress.Utils.PointFloat(1187.825!, 2246.352!)
        XrLabel72.Multiline = True
        XrLabel72.Name = "XrLabel72"
        XrLabel72.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel72.SizeF = New System.Drawing.SizeF(689.1744!, 32.87988!)
        XrLabel72.StylePriority.UseBorders = False
        XrLabel72.StylePriority.UseFont = False
        XrLabel72.StylePriority.UseTextAlignment = False
        XrLabel72.Text = "¯¯¯¯¯  Autenticação Mecânica - Ficha de Compensação   ¯¯"
        XrLabel72.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel71
        '
        XrLabel71.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel71.Dpi = 254.0!
        XrLabel71.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel71.LocationFloat = New DevExpress.Utils.PointFloat(0.500025!, 1457.841!)
        XrLabel71.Multiline = True
        XrLabel71.Name = "XrLabel71"
        XrLabel71.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel71.SizeF = New System.Drawing.SizeF(851.3835!, 32.87999!)
        XrLabel71.StylePriority.UseBorders = False
        XrLabel71.StylePriority.UseFont = False
        XrLabel71.StylePriority.UseTextAlignment = False
        XrLabel71.Text = "Recebimento através do cheque núm.                                               do banco"
        XrLabel71.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel1
        '
        XrPanel1.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel1.CanGrow = False
        XrPanel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel2})
        XrPanel1.Dpi = 254.0!
        XrPanel1.LocationFloat = New DevExpress.Utils.PointFloat(557.9999!, 763.1584!)
        XrPanel1.Name = "XrPanel1"
        XrPanel1.SizeF = New System.Drawing.SizeF(1319.5!, 78.99994!)
        XrPanel1.StylePriority.UseBorders = False
        '
        'XrLabel2
        '
        XrLabel2.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel2.CanGrow = False
        XrLabel2.Dpi = 254.0!
        XrLabel2.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(5.000061!, 18.99994!)
        XrLabel2.Name = "XrLabel2"
        XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel2.SizeF = New System.Drawing.SizeF(1308.0!, 50.00006!)
        XrLabel2.StylePriority.UseBorders = False
        XrLabel2.StylePriority.UseFont = False
        XrLabel2.StylePriority.UseTextAlignment = False
        XrLabel2.Text = "RECIBO DO PAGADOR"
        XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        XrLabel2.WordWrap = False
        '
        'XrPanel7
        '
        XrPanel7.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel7.CanGrow = False
        XrPanel7.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel15, XrLabel17})
        XrPanel7.Dpi = 254.0!
        XrPanel7.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 842.1588!)
        XrPanel7.Name = "XrPanel7"
        XrPanel7.SizeF = New System.Drawing.SizeF(1431.0!, 50.00006!)
        XrPanel7.StylePriority.UseBorders = False
        '
        'XrLabel15
        '
        XrLabel15.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel15.Dpi = 254.0!
        XrLabel15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LocalPagamento]")})
        XrLabel15.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!)
        XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(18.00001!, 24.25039!)
        XrLabel15.Name = "XrLabel15"
        XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel15.SizeF = New System.Drawing.SizeF(1388.0!, 18.5001!)
        XrLabel15.StylePriority.UseBorders = False
        XrLabel15.StylePriority.UseFont = False
        XrLabel15.StylePriority.UseTextAlignment = False
        XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel17
        '
        XrLabel17.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel17.Dpi = 254.0!
        XrLabel17.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!)
        XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(8.999772!, 3.250424!)
        XrLabel17.Name = "XrLabel17"
        XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel17.SizeF = New System.Drawing.SizeF(313.9996!, 21.00012!)
        XrLabel17.StylePriority.UseBorders = False
        XrLabel17.StylePriority.UseFont = False
        XrLabel17.Text = "Local de Pagamento"
        '
        'XrPanel9
        '
        XrPanel9.Borders = DevExpress.XtraPrinting.BorderSide.Left
        XrPanel9.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel77, XrLabel20, XrLabel23, XrLabel24, XrLabel25, XrLabel26, XrLabel27, XrLabel28, XrLabel29})
        XrPanel9.Dpi = 254.0!
        XrPanel9.LocationFloat = New DevExpress.Utils.PointFloat(0.500017!, 1107.159!)
        XrPanel9.Name = "XrPanel9"
        XrPanel9.SizeF = New System.Drawing.SizeF(1430.5!, 237.4988!)
        XrPanel9.StylePriority.UseBorders = False
        '
        'XrLabel77
        '
        XrLabel77.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel77.Dpi = 254.0!
        XrLabel77.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel77.LocationFloat = New DevExpress.Utils.PointFloat(921.9475!, 39.00061!)
        XrLabel77.Name = "XrLabel77"
        XrLabel77.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel77.SizeF = New System.Drawing.SizeF(208.0525!, 32.88!)
        XrLabel77.StylePriority.UseBorders = False
        XrLabel77.StylePriority.UseFont = False
        XrLabel77.StylePriority.UseTextAlignment = False
        XrLabel77.Text = "Nota Eletronica:"
        XrLabel77.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel20
        '
        XrLabel20.AutoWidth = True
        XrLabel20.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel20.CanShrink = True
        XrLabel20.Dpi = 254.0!
        XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[MensagemProtesto]")})
        XrLabel20.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(9.000187!, 158.9996!)
        XrLabel20.Multiline = True
        XrLabel20.Name = "XrLabel20"
        XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel20.SizeF = New System.Drawing.SizeF(1418.5!, 53.50037!)
        XrLabel20.StylePriority.UseBorders = False
        XrLabel20.StylePriority.UseFont = False
        XrLabel20.StylePriority.UseTextAlignment = False
        XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel23
        '
        XrLabel23.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        XrLabel23.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel23.Dpi = 254.0!
        XrLabel23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosNfse]")})
        XrLabel23.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(1154.902!, 39.00073!)
        XrLabel23.Name = "XrLabel23"
        XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel23.SizeF = New System.Drawing.SizeF(272.5984!, 32.87988!)
        XrLabel23.StylePriority.UseBorderDashStyle = False
        XrLabel23.StylePriority.UseBorders = False
        XrLabel23.StylePriority.UseFont = False
        '
        'XrLabel24
        '
        XrLabel24.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel24.Dpi = 254.0!
        XrLabel24.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel24.LocationFloat = New DevExpress.Utils.PointFloat(5.999955!, 5.0!)
        XrLabel24.Name = "XrLabel24"
        XrLabel24.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel24.SizeF = New System.Drawing.SizeF(479.4958!, 32.87999!)
        XrLabel24.StylePriority.UseBorders = False
        XrLabel24.StylePriority.UseFont = False
        XrLabel24.StylePriority.UseTextAlignment = False
        XrLabel24.Text = "Texto de Responsabilidade do Beneficiário"
        XrLabel24.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel25
        '
        XrLabel25.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel25.CanGrow = False
        XrLabel25.Dpi = 254.0!
        XrLabel25.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mensagem3]")})
        XrLabel25.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel25.LocationFloat = New DevExpress.Utils.PointFloat(11.00002!, 119.0009!)
        XrLabel25.Name = "XrLabel25"
        XrLabel25.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel25.SizeF = New System.Drawing.SizeF(1416.5!, 32.87952!)
        XrLabel25.StylePriority.UseBorders = False
        XrLabel25.StylePriority.UseFont = False
        XrLabel25.StylePriority.UseTextAlignment = False
        XrLabel25.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel25.WordWrap = False
        '
        'XrLabel26
        '
        XrLabel26.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel26.CanGrow = False
        XrLabel26.Dpi = 254.0!
        XrLabel26.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mensagem2]")})
        XrLabel26.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel26.LocationFloat = New DevExpress.Utils.PointFloat(10.99997!, 78.00073!)
        XrLabel26.Name = "XrLabel26"
        XrLabel26.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel26.SizeF = New System.Drawing.SizeF(1416.5!, 32.87952!)
        XrLabel26.StylePriority.UseBorders = False
        XrLabel26.StylePriority.UseFont = False
        XrLabel26.StylePriority.UseTextAlignment = False
        XrLabel26.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel26.WordWrap = False
        '
        'XrLabel27
        '
        XrLabel27.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel27.CanGrow = False
        XrLabel27.Dpi = 254.0!
        XrLabel27.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mensagem1]")})
        XrLabel27.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel27.LocationFloat = New DevExpress.Utils.PointFloat(10.99997!, 39.00073!)
        XrLabel27.Name = "XrLabel27"
        XrLabel27.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel27.SizeF = New System.Drawing.SizeF(858.4979!, 32.88!)
        XrLabel27.StylePriority.UseBorders = False
        XrLabel27.StylePriority.UseFont = False
        XrLabel27.StylePriority.UseTextAlignment = False
        XrLabel27.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel27.WordWrap = False
        '
        'XrLabel28
        '
        XrLabel28.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel28.Dpi = 254.0!
        XrLabel28.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Replace([Duplicata], ToStr('(RPS '+[DadosAdicionais].[RPS] + ')'), '')")})
        XrLabel28.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel28.LocationFloat = New DevExpress.Utils.PointFloat(1154.902!, 6.120728!)
        XrLabel28.Name = "XrLabel28"
        XrLabel28.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel28.SizeF = New System.Drawing.SizeF(272.5984!, 32.87952!)
        XrLabel28.StylePriority.UseBorders = False
        XrLabel28.StylePriority.UseFont = False
        XrLabel28.StylePriority.UseTextAlignment = False
        XrLabel28.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel29
        '
        XrLabel29.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel29.Dpi = 254.0!
        XrLabel29.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel29.LocationFloat = New DevExpress.Utils.PointFloat(921.9475!, 6.120728!)
        XrLabel29.Name = "XrLabel29"
        XrLabel29.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel29.SizeF = New System.Drawing.SizeF(208.0525!, 32.88!)
        XrLabel29.StylePriority.UseBorders = False
        XrLabel29.StylePriority.UseFont = False
        XrLabel29.StylePriority.UseTextAlignment = False
        XrLabel29.Text = "Ref.Duplicata:"
        XrLabel29.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrPanel10
        '
        XrPanel10.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel10.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel120, XrLabel80, XrLabel79, XrLabel30, XrLabel31, XrLabel32})
        XrPanel10.Dpi = 254.0!
        XrPanel10.LocationFloat = New DevExpress.Utils.PointFloat(0.5000217!, 1344.658!)
        XrPanel10.Name = "XrPanel10"
        XrPanel10.SizeF = New System.Drawing.SizeF(1877.0!, 103.1827!)
        XrPanel10.StylePriority.UseBorders = False
        '
        'XrLabel120
        '
        XrLabel120.AutoWidth = True
        XrLabel120.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel120.CanShrink = True
        XrLabel120.Dpi = 254.0!
        XrLabel120.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnderecoSacado]" & Global.Microsoft.VisualBasic.ChrW(10))})
        XrLabel120.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel120.LocationFloat = New DevExpress.Utils.PointFloat(106.9069!, 36.9397!)
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub

End Class
