Partial Class LayoutBoletoFatura
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the DevExpress Report Designer
    'It can be modified using the DevExpress Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim Interleaved2of5Generator1 As DevExpress.XtraPrinting.BarCode.Interleaved2of5Generator = New DevExpress.XtraPrinting.BarCode.Interleaved2of5Generator()
        Detail = New DevExpress.XtraReports.UI.DetailBand()
        XrPictureBox2 = New DevExpress.XtraReports.UI.XRPictureBox()
        XrLabel82 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel83 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel81 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel53 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel57 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel13 = New DevExpress.XtraReports.UI.XRPanel()
        XrPictureBox3 = New DevExpress.XtraReports.UI.XRPictureBox()
        XrLabel61 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel84 = New DevExpress.XtraReports.UI.XRLabel()
        panel1 = New DevExpress.XtraReports.UI.XRPanel()
        label3 = New DevExpress.XtraReports.UI.XRLabel()
        label4 = New DevExpress.XtraReports.UI.XRLabel()
        panel2 = New DevExpress.XtraReports.UI.XRPanel()
        label5 = New DevExpress.XtraReports.UI.XRLabel()
        label6 = New DevExpress.XtraReports.UI.XRLabel()
        panel3 = New DevExpress.XtraReports.UI.XRPanel()
        label7 = New DevExpress.XtraReports.UI.XRLabel()
        label8 = New DevExpress.XtraReports.UI.XRLabel()
        panel4 = New DevExpress.XtraReports.UI.XRPanel()
        label9 = New DevExpress.XtraReports.UI.XRLabel()
        label10 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel8 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel88 = New DevExpress.XtraReports.UI.XRLabel()
        XrPictureBox4 = New DevExpress.XtraReports.UI.XRPictureBox()
        XrPanel9 = New DevExpress.XtraReports.UI.XRPanel()
        XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        XrPanel11 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel24 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel10 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel25 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel15 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel40 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel41 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel19 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel45 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel46 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel18 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel44 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel43 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel42 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel20 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel47 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel48 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel17 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel63 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel64 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel32 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel65 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel66 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel33 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel67 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel68 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel34 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel69 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel70 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel35 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel71 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel72 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel21 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel49 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel50 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel16 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel79 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel80 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel28 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel77 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel78 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel29 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel75 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel76 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel30 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel73 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel31 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel74 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel22 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel51 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel52 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel14 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel39 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel38 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel36 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel35 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel34 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel32 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel23 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel54 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel24 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel56 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel25 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel58 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel26 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel60 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel27 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel62 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel12 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel31 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel30 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel29 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel28 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel27 = New DevExpress.XtraReports.UI.XRLabel()
        XrPanel7 = New DevExpress.XtraReports.UI.XRPanel()
        XrLabel33 = New DevExpress.XtraReports.UI.XRLabel()
        XrBarCode1 = New DevExpress.XtraReports.UI.XRBarCode()
        XrLabel26 = New DevExpress.XtraReports.UI.XRLabel()
        TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        LabelNotaEletronica = New DevExpress.XtraReports.UI.CalculatedField()
        PixCopiaCola = New DevExpress.XtraReports.UI.CalculatedField()
        pixEmv = New DevExpress.XtraReports.UI.CalculatedField()
        BoletoDataSource = New DevExpress.DataAccess.ObjectBinding.ObjectDataSource(components)
        CType(BoletoDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrPictureBox2, XrLabel82, XrLabel83, XrLabel81, XrLabel53, XrLabel57, XrPanel13, panel1, panel2, panel3, panel4, XrPanel8, XrPictureBox4, XrPanel9, XrPanel11, XrPanel10, XrPanel15, XrPanel19, XrPanel18, XrPanel20, XrPanel17, XrPanel32, XrPanel33, XrPanel34, XrPanel35, XrPanel21, XrPanel16, XrPanel28, XrPanel29, XrPanel30, XrPanel31, XrPanel22, XrPanel14, XrPanel23, XrPanel24, XrPanel25, XrPanel26, XrPanel27, XrPanel12, XrPanel7})
        Detail.Dpi = 254.0!
        Detail.HeightF = 2700.0!
        Detail.Name = "Detail"
        Detail.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        Detail.SnapLinePadding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPictureBox2
        '
        XrPictureBox2.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrPictureBox2.Dpi = 254.0!
        XrPictureBox2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[LogoEmpresa]")})
        XrPictureBox2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        XrPictureBox2.Name = "XrPictureBox2"
        XrPictureBox2.SizeF = New System.Drawing.SizeF(360.0!, 200.0!)
        XrPictureBox2.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        XrPictureBox2.StylePriority.UseBorders = False
        '
        'XrLabel82
        '
        XrLabel82.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel82.CanGrow = False
        XrLabel82.Dpi = 254.0!
        XrLabel82.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.RazaoEmpresa]")})
        XrLabel82.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel82.LocationFloat = New DevExpress.Utils.PointFloat(380.0!, 10.0!)
        XrLabel82.Name = "XrLabel82"
        XrLabel82.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel82.SizeF = New System.Drawing.SizeF(1080.0!, 45.0!)
        XrLabel82.StylePriority.UseBorders = False
        XrLabel82.StylePriority.UseFont = False
        XrLabel82.StylePriority.UseTextAlignment = False
        XrLabel82.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel83
        '
        XrLabel83.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel83.CanGrow = False
        XrLabel83.Dpi = 254.0!
        XrLabel83.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Remove([DadosAdicionais.CnpjImEmpresa], 24)")})
        XrLabel83.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        XrLabel83.LocationFloat = New DevExpress.Utils.PointFloat(380.0!, 60.0!)
        XrLabel83.Name = "XrLabel83"
        XrLabel83.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel83.SizeF = New System.Drawing.SizeF(1080.0!, 40.0!)
        XrLabel83.StylePriority.UseBorders = False
        XrLabel83.StylePriority.UseFont = False
        XrLabel83.StylePriority.UseTextAlignment = False
        XrLabel83.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel81
        '
        XrLabel81.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel81.CanGrow = False
        XrLabel81.Dpi = 254.0!
        XrLabel81.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais].[CidadeEmpresa] + ' - ' + [DadosAdicionais].[EstadoEmpresa] + ' - CEP: ' + [DadosAdicionais].[CepEmpresa]")})
        XrLabel81.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        XrLabel81.LocationFloat = New DevExpress.Utils.PointFloat(380.0!, 105.0!)
        XrLabel81.Name = "XrLabel81"
        XrLabel81.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel81.SizeF = New System.Drawing.SizeF(1080.0!, 40.0!)
        XrLabel81.StylePriority.UseBorders = False
        XrLabel81.StylePriority.UseFont = False
        XrLabel81.StylePriority.UseTextAlignment = False
        XrLabel81.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel53
        '
        XrLabel53.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel53.CanGrow = False
        XrLabel53.Dpi = 254.0!
        XrLabel53.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel53.LocationFloat = New DevExpress.Utils.PointFloat(1480.0!, 10.0!)
        XrLabel53.Name = "XrLabel53"
        XrLabel53.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel53.SizeF = New System.Drawing.SizeF(400.0!, 30.0!)
        XrLabel53.StylePriority.UseBorders = False
        XrLabel53.StylePriority.UseFont = False
        XrLabel53.StylePriority.UseTextAlignment = False
        XrLabel53.Text = "Fatura / Duplicata"
        XrLabel53.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel57
        '
        XrLabel57.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel57.CanGrow = False
        XrLabel57.Dpi = 254.0!
        XrLabel57.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Duplicata]")})
        XrLabel57.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel57.LocationFloat = New DevExpress.Utils.PointFloat(1480.0!, 40.0!)
        XrLabel57.Name = "XrLabel57"
        XrLabel57.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel57.SizeF = New System.Drawing.SizeF(400.0!, 45.0!)
        XrLabel57.StylePriority.UseBorders = False
        XrLabel57.StylePriority.UseFont = False
        XrLabel57.StylePriority.UseTextAlignment = False
        XrLabel57.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrPanel13
        '
        XrPanel13.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel13.CanGrow = False
        XrPanel13.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrPictureBox3, XrLabel61, XrLabel84})
        XrPanel13.Dpi = 254.0!
        XrPanel13.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 230.0!)
        XrPanel13.Name = "XrPanel13"
        XrPanel13.SizeF = New System.Drawing.SizeF(1880.0!, 80.0!)
        XrPanel13.StylePriority.UseBorders = False
        '
        'XrPictureBox3
        '
        XrPictureBox3.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrPictureBox3.Dpi = 254.0!
        XrPictureBox3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[LogoBanco]")})
        XrPictureBox3.LocationFloat = New DevExpress.Utils.PointFloat(3.0!, 5.0!)
        XrPictureBox3.Name = "XrPictureBox3"
        XrPictureBox3.SizeF = New System.Drawing.SizeF(380.0!, 70.0!)
        XrPictureBox3.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        XrPictureBox3.StylePriority.UseBorders = False
        '
        'XrLabel61
        '
        XrLabel61.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrLabel61.CanGrow = False
        XrLabel61.Dpi = 254.0!
        XrLabel61.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoBanco]")})
        XrLabel61.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel61.LocationFloat = New DevExpress.Utils.PointFloat(390.0!, 10.0!)
        XrLabel61.Name = "XrLabel61"
        XrLabel61.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel61.SizeF = New System.Drawing.SizeF(160.0!, 60.0!)
        XrLabel61.StylePriority.UseBorders = False
        XrLabel61.StylePriority.UseFont = False
        XrLabel61.StylePriority.UseTextAlignment = False
        XrLabel61.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel84
        '
        XrLabel84.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel84.CanGrow = False
        XrLabel84.Dpi = 254.0!
        XrLabel84.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LinhaDigitavel]")})
        XrLabel84.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel84.LocationFloat = New DevExpress.Utils.PointFloat(560.0!, 15.0!)
        XrLabel84.Name = "XrLabel84"
        XrLabel84.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel84.SizeF = New System.Drawing.SizeF(1315.0!, 55.0!)
        XrLabel84.StylePriority.UseBorders = False
        XrLabel84.StylePriority.UseFont = False
        XrLabel84.StylePriority.UseTextAlignment = False
        XrLabel84.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'panel1
        '
        panel1.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        panel1.CanGrow = False
        panel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {label3, label4})
        panel1.Dpi = 254.0!
        panel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 330.0!)
        panel1.Name = "panel1"
        panel1.SizeF = New System.Drawing.SizeF(880.0!, 80.0!)
        panel1.StylePriority.UseBorders = False
        '
        'label3
        '
        label3.Borders = DevExpress.XtraPrinting.BorderSide.None
        label3.CanGrow = False
        label3.Dpi = 254.0!
        label3.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        label3.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 5.0!)
        label3.Name = "label3"
        label3.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label3.SizeF = New System.Drawing.SizeF(870.0!, 28.0!)
        label3.StylePriority.UseBorders = False
        label3.StylePriority.UseFont = False
        label3.StylePriority.UseTextAlignment = False
        label3.Text = "Pagador"
        label3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'label4
        '
        label4.Borders = DevExpress.XtraPrinting.BorderSide.None
        label4.CanGrow = False
        label4.Dpi = 254.0!
        label4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sacado]")})
        label4.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        label4.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 35.0!)
        label4.Name = "label4"
        label4.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label4.SizeF = New System.Drawing.SizeF(870.0!, 40.0!)
        label4.StylePriority.UseBorders = False
        label4.StylePriority.UseFont = False
        label4.StylePriority.UseTextAlignment = False
        label4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'panel2
        '
        panel2.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        panel2.CanGrow = False
        panel2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {label5, label6})
        panel2.Dpi = 254.0!
        panel2.LocationFloat = New DevExpress.Utils.PointFloat(880.0!, 330.0!)
        panel2.Name = "panel2"
        panel2.SizeF = New System.Drawing.SizeF(330.0!, 80.0!)
        panel2.StylePriority.UseBorders = False
        '
        'label5
        '
        label5.Borders = DevExpress.XtraPrinting.BorderSide.None
        label5.CanGrow = False
        label5.Dpi = 254.0!
        label5.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        label5.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 5.0!)
        label5.Name = "label5"
        label5.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label5.SizeF = New System.Drawing.SizeF(320.0!, 28.0!)
        label5.StylePriority.UseBorders = False
        label5.StylePriority.UseFont = False
        label5.StylePriority.UseTextAlignment = False
        label5.Text = "Nº Documento"
        label5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'label6
        '
        label6.Borders = DevExpress.XtraPrinting.BorderSide.None
        label6.CanGrow = False
        label6.Dpi = 254.0!
        label6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NumeroDocumento]")})
        label6.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        label6.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 35.0!)
        label6.Name = "label6"
        label6.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label6.SizeF = New System.Drawing.SizeF(320.0!, 40.0!)
        label6.StylePriority.UseBorders = False
        label6.StylePriority.UseFont = False
        label6.StylePriority.UseTextAlignment = False
        label6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'panel3
        '
        panel3.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        panel3.CanGrow = False
        panel3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {label7, label8})
        panel3.Dpi = 254.0!
        panel3.LocationFloat = New DevExpress.Utils.PointFloat(1210.0!, 330.0!)
        panel3.Name = "panel3"
        panel3.SizeF = New System.Drawing.SizeF(300.0!, 80.0!)
        panel3.StylePriority.UseBorders = False
        '
        'label7
        '
        label7.Borders = DevExpress.XtraPrinting.BorderSide.None
        label7.CanGrow = False
        label7.Dpi = 254.0!
        label7.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        label7.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 5.0!)
        label7.Name = "label7"
        label7.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label7.SizeF = New System.Drawing.SizeF(290.0!, 28.0!)
        label7.StylePriority.UseBorders = False
        label7.StylePriority.UseFont = False
        label7.StylePriority.UseTextAlignment = False
        label7.Text = "Vencimento"
        label7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'label8
        '
        label8.Borders = DevExpress.XtraPrinting.BorderSide.None
        label8.CanGrow = False
        label8.Dpi = 254.0!
        label8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Vencimento]")})
        label8.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        label8.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 35.0!)
        label8.Name = "label8"
        label8.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label8.SizeF = New System.Drawing.SizeF(290.0!, 40.0!)
        label8.StylePriority.UseBorders = False
        label8.StylePriority.UseFont = False
        label8.StylePriority.UseTextAlignment = False
        label8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        label8.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'panel4
        '
        panel4.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        panel4.CanGrow = False
        panel4.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {label9, label10})
        panel4.Dpi = 254.0!
        panel4.LocationFloat = New DevExpress.Utils.PointFloat(1510.0!, 330.0!)
        panel4.Name = "panel4"
        panel4.SizeF = New System.Drawing.SizeF(370.0!, 80.0!)
        panel4.StylePriority.UseBorders = False
        '
        'label9
        '
        label9.Borders = DevExpress.XtraPrinting.BorderSide.None
        label9.CanGrow = False
        label9.Dpi = 254.0!
        label9.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        label9.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 5.0!)
        label9.Name = "label9"
        label9.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label9.SizeF = New System.Drawing.SizeF(360.0!, 28.0!)
        label9.StylePriority.UseBorders = False
        label9.StylePriority.UseFont = False
        label9.StylePriority.UseTextAlignment = False
        label9.Text = "Valor do Documento"
        label9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'label10
        '
        label10.Borders = DevExpress.XtraPrinting.BorderSide.None
        label10.CanGrow = False
        label10.Dpi = 254.0!
        label10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ValorDocumento]")})
        label10.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        label10.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 35.0!)
        label10.Name = "label10"
        label10.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        label10.SizeF = New System.Drawing.SizeF(360.0!, 40.0!)
        label10.StylePriority.UseBorders = False
        label10.StylePriority.UseFont = False
        label10.StylePriority.UseTextAlignment = False
        label10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        label10.TextFormatString = "{0:n2}"
        '
        'XrPanel8
        '
        XrPanel8.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                Or DevExpress.XtraPrinting.BorderSide.Right) _
                Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel8.CanGrow = False
        XrPanel8.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel88})
        XrPanel8.Dpi = 254.0!
        XrPanel8.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 430.0!)
        XrPanel8.Name = "XrPanel8"
        XrPanel8.SizeF = New System.Drawing.SizeF(1480.0!, 1300.0!)
        XrPanel8.StylePriority.UseBorders = False
        '
        'XrLabel88
        '
        XrLabel88.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel88.CanGrow = False
        XrLabel88.Dpi = 254.0!
        XrLabel88.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.DiscriminacaoServicos]")})
        XrLabel88.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel88.LocationFloat = New DevExpress.Utils.PointFloat(5.0!, 5.0!)
        XrLabel88.Multiline = True
        XrLabel88.Name = "XrLabel88"
        XrLabel88.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel88.SizeF = New System.Drawing.SizeF(1470.0!, 1290.0!)
        XrLabel88.StylePriority.UseBorders = False
        XrLabel88.StylePriority.UseFont = False
        XrLabel88.StylePriority.UseTextAlignment = False
        XrLabel88.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPictureBox4
        '
        XrPictureBox4.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrPictureBox4.Dpi = 254.0!
        XrPictureBox4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "Iif([pixEmv] = True, [QRCode], '')")})
        XrPictureBox4.LocationFloat = New DevExpress.Utils.PointFloat(1520.0!, 430.0!)
        XrPictureBox4.Name = "XrPictureBox4"
        XrPictureBox4.SizeF = New System.Drawing.SizeF(360.0!, 360.0!)
        XrPictureBox4.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        XrPictureBox4.StylePriority.UseBorders = False
        '
        'XrPanel9
        '
        XrPanel9.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel9.CanGrow = False
        XrPanel9.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrPictureBox1})
        XrPanel9.Dpi = 254.0!
        XrPanel9.LocationFloat = New DevExpress.Utils.PointFloat(3.000037!, 1830.0!)
        XrPanel9.Name = "XrPanel9"
        XrPanel9.SizeF = New System.Drawing.SizeF(389.4999!, 79.00018!)
        XrPanel9.StylePriority.UseBorders = False
        '
        'XrPictureBox1
        '
        XrPictureBox1.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrPictureBox1.Dpi = 254.0!
        XrPictureBox1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[LogoBanco]")})
        XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(2.999955!, 3.000122!)
        XrPictureBox1.Name = "XrPictureBox1"
        XrPictureBox1.SizeF = New System.Drawing.SizeF(380.3758!, 65.99969!)
        XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        XrPictureBox1.StylePriority.UseBorders = False
        '
        'XrPanel11
        '
        XrPanel11.Borders = CType((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel11.CanGrow = False
        XrPanel11.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel24})
        XrPanel11.Dpi = 254.0!
        XrPanel11.LocationFloat = New DevExpress.Utils.PointFloat(392.4999!, 1830.0!)
        XrPanel11.Name = "XrPanel11"
        XrPanel11.SizeF = New System.Drawing.SizeF(169.9999!, 79.0!)
        XrPanel11.StylePriority.UseBorders = False
        '
        'XrLabel24
        '
        XrLabel24.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel24.Dpi = 254.0!
        XrLabel24.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoBanco]")})
        XrLabel24.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel24.LocationFloat = New DevExpress.Utils.PointFloat(4.0!, 19.0!)
        XrLabel24.Name = "XrLabel24"
        XrLabel24.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel24.SizeF = New System.Drawing.SizeF(163.0!, 49.99999!)
        XrLabel24.StylePriority.UseBorders = False
        XrLabel24.StylePriority.UseFont = False
        XrLabel24.StylePriority.UseTextAlignment = False
        XrLabel24.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrPanel10
        '
        XrPanel10.Borders = CType((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel10.CanGrow = False
        XrPanel10.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel25})
        XrPanel10.Dpi = 254.0!
        XrPanel10.LocationFloat = New DevExpress.Utils.PointFloat(562.4999!, 1830.0!)
        XrPanel10.Name = "XrPanel10"
        XrPanel10.SizeF = New System.Drawing.SizeF(1317.5!, 78.99994!)
        XrPanel10.StylePriority.UseBorders = False
        '
        'XrLabel25
        '
        XrLabel25.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel25.Dpi = 254.0!
        XrLabel25.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LinhaDigitavel]")})
        XrLabel25.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel25.LocationFloat = New DevExpress.Utils.PointFloat(5.000067!, 26.89745!)
        XrLabel25.Name = "XrLabel25"
        XrLabel25.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel25.SizeF = New System.Drawing.SizeF(1308.0!, 38.10267!)
        XrLabel25.StylePriority.UseBorders = False
        XrLabel25.StylePriority.UseFont = False
        XrLabel25.StylePriority.UseTextAlignment = False
        XrLabel25.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrPanel15
        '
        XrPanel15.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel15.CanGrow = False
        XrPanel15.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel40, XrLabel41})
        XrPanel15.Dpi = 254.0!
        XrPanel15.LocationFloat = New DevExpress.Utils.PointFloat(2.499982!, 1909.0!)
        XrPanel15.Name = "XrPanel15"
        XrPanel15.SizeF = New System.Drawing.SizeF(1431.0!, 50.00006!)
        XrPanel15.StylePriority.UseBorders = False
        '
        'XrLabel40
        '
        XrLabel40.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel40.Dpi = 254.0!
        XrLabel40.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LocalPagamento]")})
        XrLabel40.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!)
        XrLabel40.LocationFloat = New DevExpress.Utils.PointFloat(18.00001!, 24.25039!)
        XrLabel40.Name = "XrLabel40"
        XrLabel40.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel40.SizeF = New System.Drawing.SizeF(1388.0!, 18.5001!)
        XrLabel40.StylePriority.UseBorders = False
        XrLabel40.StylePriority.UseFont = False
        XrLabel40.StylePriority.UseTextAlignment = False
        XrLabel40.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel41
        '
        XrLabel41.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel41.Dpi = 254.0!
        XrLabel41.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!)
        XrLabel41.LocationFloat = New DevExpress.Utils.PointFloat(8.999772!, 3.250424!)
        XrLabel41.Name = "XrLabel41"
        XrLabel41.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel41.SizeF = New System.Drawing.SizeF(313.9996!, 21.00012!)
        XrLabel41.StylePriority.UseBorders = False
        XrLabel41.StylePriority.UseFont = False
        XrLabel41.Text = "Local de Pagamento"
        '
        'XrPanel19
        '
        XrPanel19.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel19.CanGrow = False
        XrPanel19.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel45, XrLabel46})
        XrPanel19.Dpi = 254.0!
        XrPanel19.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 1909.25!)
        XrPanel19.Name = "XrPanel19"
        XrPanel19.SizeF = New System.Drawing.SizeF(446.4999!, 50.0!)
        XrPanel19.StylePriority.UseBorders = False
        '
        'XrLabel45
        '
        XrLabel45.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel45.Dpi = 254.0!
        XrLabel45.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Vencimento]")})
        XrLabel45.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel45.LocationFloat = New DevExpress.Utils.PointFloat(257.0726!, 22.50006!)
        XrLabel45.Name = "XrLabel45"
        XrLabel45.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel45.SizeF = New System.Drawing.SizeF(171.629!, 21.00001!)
        XrLabel45.StylePriority.UseBorders = False
        XrLabel45.StylePriority.UseFont = False
        XrLabel45.StylePriority.UseTextAlignment = False
        XrLabel45.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        XrLabel45.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel46
        '
        XrLabel46.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel46.Dpi = 254.0!
        XrLabel46.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel46.LocationFloat = New DevExpress.Utils.PointFloat(8.999772!, 3.499947!)
        XrLabel46.Name = "XrLabel46"
        XrLabel46.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel46.SizeF = New System.Drawing.SizeF(159.2185!, 22.00003!)
        XrLabel46.StylePriority.UseBorders = False
        XrLabel46.StylePriority.UseFont = False
        XrLabel46.Text = "Vencimento"
        '
        'XrPanel18
        '
        XrPanel18.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel18.CanGrow = False
        XrPanel18.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel44, XrLabel43, XrLabel42})
        XrPanel18.Dpi = 254.0!
        XrPanel18.LocationFloat = New DevExpress.Utils.PointFloat(2.499972!, 1959.0!)
        XrPanel18.Name = "XrPanel18"
        XrPanel18.SizeF = New System.Drawing.SizeF(1431.0!, 95.0!)
        XrPanel18.StylePriority.UseBorders = False
        '
        'XrLabel44
        '
        XrLabel44.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel44.Dpi = 254.0!
        XrLabel44.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnderecoCedente]")})
        XrLabel44.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel44.LocationFloat = New DevExpress.Utils.PointFloat(22.49994!, 55.82367!)
        XrLabel44.Name = "XrLabel44"
        XrLabel44.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel44.SizeF = New System.Drawing.SizeF(1388.0!, 22.0!)
        XrLabel44.StylePriority.UseBorders = False
        XrLabel44.StylePriority.UseFont = False
        XrLabel44.StylePriority.UseTextAlignment = False
        XrLabel44.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel43
        '
        XrLabel43.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel43.Dpi = 254.0!
        XrLabel43.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Cedente]")})
        XrLabel43.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel43.LocationFloat = New DevExpress.Utils.PointFloat(22.49994!, 32.82367!)
        XrLabel43.Name = "XrLabel43"
        XrLabel43.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel43.SizeF = New System.Drawing.SizeF(1388.0!, 22.0!)
        XrLabel43.StylePriority.UseBorders = False
        XrLabel43.StylePriority.UseFont = False
        XrLabel43.StylePriority.UseTextAlignment = False
        XrLabel43.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel42
        '
        XrLabel42.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel42.Dpi = 254.0!
        XrLabel42.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel42.LocationFloat = New DevExpress.Utils.PointFloat(8.999773!, 8.823683!)
        XrLabel42.Name = "XrLabel42"
        XrLabel42.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel42.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel42.StylePriority.UseBorders = False
        XrLabel42.StylePriority.UseFont = False
        XrLabel42.Text = "Beneficiário"
        '
        'XrPanel20
        '
        XrPanel20.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel20.CanGrow = False
        XrPanel20.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel47, XrLabel48})
        XrPanel20.Dpi = 254.0!
        XrPanel20.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 1959.25!)
        XrPanel20.Name = "XrPanel20"
        XrPanel20.SizeF = New System.Drawing.SizeF(446.4999!, 59.99994!)
        XrPanel20.StylePriority.UseBorders = False
        '
        'XrLabel47
        '
        XrLabel47.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel47.Dpi = 254.0!
        XrLabel47.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoCedente]")})
        XrLabel47.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel47.LocationFloat = New DevExpress.Utils.PointFloat(96.99988!, 26.57333!)
        XrLabel47.Name = "XrLabel47"
        XrLabel47.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel47.SizeF = New System.Drawing.SizeF(331.7018!, 26.00002!)
        XrLabel47.StylePriority.UseBorders = False
        XrLabel47.StylePriority.UseFont = False
        XrLabel47.StylePriority.UseTextAlignment = False
        XrLabel47.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel48
        '
        XrLabel48.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel48.Dpi = 254.0!
        XrLabel48.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel48.LocationFloat = New DevExpress.Utils.PointFloat(8.999649!, 3.499949!)
        XrLabel48.Name = "XrLabel48"
        XrLabel48.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel48.SizeF = New System.Drawing.SizeF(373.0221!, 22.0!)
        XrLabel48.StylePriority.UseBorders = False
        XrLabel48.StylePriority.UseFont = False
        XrLabel48.Text = "Agência/Código do Beneficiário"
        '
        'XrPanel17
        '
        XrPanel17.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel17.CanGrow = False
        XrPanel17.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel63, XrLabel64})
        XrPanel17.Dpi = 254.0!
        XrPanel17.LocationFloat = New DevExpress.Utils.PointFloat(2.499972!, 2054.0!)
        XrPanel17.Name = "XrPanel17"
        XrPanel17.SizeF = New System.Drawing.SizeF(240.0!, 60.0!)
        XrPanel17.StylePriority.UseBorders = False
        '
        'XrLabel63
        '
        XrLabel63.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel63.Dpi = 254.0!
        XrLabel63.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Emissao]")})
        XrLabel63.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel63.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 27.24975!)
        XrLabel63.Name = "XrLabel63"
        XrLabel63.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel63.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel63.StylePriority.UseBorders = False
        XrLabel63.StylePriority.UseFont = False
        XrLabel63.StylePriority.UseTextAlignment = False
        XrLabel63.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel63.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel64
        '
        XrLabel64.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel64.Dpi = 254.0!
        XrLabel64.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel64.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 2.750199!)
        XrLabel64.Name = "XrLabel64"
        XrLabel64.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel64.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel64.StylePriority.UseBorders = False
        XrLabel64.StylePriority.UseFont = False
        XrLabel64.StylePriority.UseTextAlignment = False
        XrLabel64.Text = "Dt. Emissão"
        XrLabel64.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel32
        '
        XrPanel32.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel32.CanGrow = False
        XrPanel32.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel65, XrLabel66})
        XrPanel32.Dpi = 254.0!
        XrPanel32.LocationFloat = New DevExpress.Utils.PointFloat(242.4999!, 2054.0!)
        XrPanel32.Name = "XrPanel32"
        XrPanel32.SizeF = New System.Drawing.SizeF(340.0!, 59.99988!)
        XrPanel32.StylePriority.UseBorders = False
        '
        'XrLabel65
        '
        XrLabel65.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel65.CanGrow = False
        XrLabel65.Dpi = 254.0!
        XrLabel65.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NumeroDocumento]")})
        XrLabel65.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel65.LocationFloat = New DevExpress.Utils.PointFloat(22.64074!, 27.2495!)
        XrLabel65.Name = "XrLabel65"
        XrLabel65.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel65.SizeF = New System.Drawing.SizeF(297.3593!, 22.0!)
        XrLabel65.StylePriority.UseBorders = False
        XrLabel65.StylePriority.UseFont = False
        XrLabel65.StylePriority.UseTextAlignment = False
        XrLabel65.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        XrLabel65.WordWrap = False
        '
        'XrLabel66
        '
        XrLabel66.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel66.Dpi = 254.0!
        XrLabel66.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel66.LocationFloat = New DevExpress.Utils.PointFloat(11.64076!, 2.750225!)
        XrLabel66.Name = "XrLabel66"
        XrLabel66.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel66.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel66.StylePriority.UseBorders = False
        XrLabel66.StylePriority.UseFont = False
        XrLabel66.StylePriority.UseTextAlignment = False
        XrLabel66.Text = "N° Documento"
        XrLabel66.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel33
        '
        XrPanel33.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel33.CanGrow = False
        XrPanel33.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel67, XrLabel68})
        XrPanel33.Dpi = 254.0!
        XrPanel33.LocationFloat = New DevExpress.Utils.PointFloat(582.4998!, 2054.0!)
        XrPanel33.Name = "XrPanel33"
        XrPanel33.SizeF = New System.Drawing.SizeF(260.0!, 60.00018!)
        XrPanel33.StylePriority.UseBorders = False
        '
        'XrLabel67
        '
        XrLabel67.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel67.Dpi = 254.0!
        XrLabel67.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Especie]")})
        XrLabel67.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel67.LocationFloat = New DevExpress.Utils.PointFloat(16.0!, 26.00006!)
        XrLabel67.Name = "XrLabel67"
        XrLabel67.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel67.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel67.StylePriority.UseBorders = False
        XrLabel67.StylePriority.UseFont = False
        XrLabel67.StylePriority.UseTextAlignment = False
        XrLabel67.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel68
        '
        XrLabel68.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel68.CanGrow = False
        XrLabel68.Dpi = 254.0!
        XrLabel68.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel68.LocationFloat = New DevExpress.Utils.PointFloat(16.0!, 2.750225!)
        XrLabel68.Name = "XrLabel68"
        XrLabel68.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel68.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel68.StylePriority.UseBorders = False
        XrLabel68.StylePriority.UseFont = False
        XrLabel68.StylePriority.UseTextAlignment = False
        XrLabel68.Text = "Esp. Doc."
        XrLabel68.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel68.WordWrap = False
        '
        'XrPanel34
        '
        XrPanel34.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel34.CanGrow = False
        XrPanel34.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel69, XrLabel70})
        XrPanel34.Dpi = 254.0!
        XrPanel34.LocationFloat = New DevExpress.Utils.PointFloat(842.5!, 2054.0!)
        XrPanel34.Name = "XrPanel34"
        XrPanel34.SizeF = New System.Drawing.SizeF(240.0!, 60.0!)
        XrPanel34.StylePriority.UseBorders = False
        '
        'XrLabel69
        '
        XrLabel69.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel69.Dpi = 254.0!
        XrLabel69.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Aceite]")})
        XrLabel69.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel69.LocationFloat = New DevExpress.Utils.PointFloat(17.0!, 27.24979!)
        XrLabel69.Name = "XrLabel69"
        XrLabel69.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel69.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel69.StylePriority.UseBorders = False
        XrLabel69.StylePriority.UseFont = False
        XrLabel69.StylePriority.UseTextAlignment = False
        XrLabel69.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel70
        '
        XrLabel70.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel70.Dpi = 254.0!
        XrLabel70.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel70.LocationFloat = New DevExpress.Utils.PointFloat(17.0!, 2.75024!)
        XrLabel70.Name = "XrLabel70"
        XrLabel70.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel70.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel70.StylePriority.UseBorders = False
        XrLabel70.StylePriority.UseFont = False
        XrLabel70.StylePriority.UseTextAlignment = False
        XrLabel70.Text = "Aceite"
        XrLabel70.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel35
        '
        XrPanel35.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel35.CanGrow = False
        XrPanel35.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel71, XrLabel72})
        XrPanel35.Dpi = 254.0!
        XrPanel35.LocationFloat = New DevExpress.Utils.PointFloat(1082.5!, 2054.0!)
        XrPanel35.Name = "XrPanel35"
        XrPanel35.SizeF = New System.Drawing.SizeF(351.0!, 60.0!)
        XrPanel35.StylePriority.UseBorders = False
        '
        'XrLabel71
        '
        XrLabel71.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel71.Dpi = 254.0!
        XrLabel71.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Emissao]")})
        XrLabel71.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel71.LocationFloat = New DevExpress.Utils.PointFloat(181.1895!, 28.2495!)
        XrLabel71.Name = "XrLabel71"
        XrLabel71.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel71.SizeF = New System.Drawing.SizeF(159.8106!, 22.0!)
        XrLabel71.StylePriority.UseBorders = False
        XrLabel71.StylePriority.UseFont = False
        XrLabel71.StylePriority.UseTextAlignment = False
        XrLabel71.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        XrLabel71.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel72
        '
        XrLabel72.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel72.Dpi = 254.0!
        XrLabel72.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel72.LocationFloat = New DevExpress.Utils.PointFloat(15.99982!, 2.750199!)
        XrLabel72.Name = "XrLabel72"
        XrLabel72.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel72.SizeF = New System.Drawing.SizeF(266.878!, 22.00018!)
        XrLabel72.StylePriority.UseBorders = False
        XrLabel72.StylePriority.UseFont = False
        XrLabel72.StylePriority.UseTextAlignment = False
        XrLabel72.Text = "Data do Documento"
        XrLabel72.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel21
        '
        XrPanel21.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel21.CanGrow = False
        XrPanel21.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel49, XrLabel50})
        XrPanel21.Dpi = 254.0!
        XrPanel21.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 2019.25!)
        XrPanel21.Name = "XrPanel21"
        XrPanel21.SizeF = New System.Drawing.SizeF(446.5!, 60.0!)
        XrPanel21.StylePriority.UseBorders = False
        '
        'XrLabel49
        '
        XrLabel49.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel49.Dpi = 254.0!
        XrLabel49.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NossoNumero]")})
        XrLabel49.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel49.LocationFloat = New DevExpress.Utils.PointFloat(96.99987!, 27.99994!)
        XrLabel49.Name = "XrLabel49"
        XrLabel49.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel49.SizeF = New System.Drawing.SizeF(331.7018!, 21.0!)
        XrLabel49.StylePriority.UseBorders = False
        XrLabel49.StylePriority.UseFont = False
        XrLabel49.StylePriority.UseTextAlignment = False
        XrLabel49.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel50
        '
        XrLabel50.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel50.Dpi = 254.0!
        XrLabel50.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel50.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel50.Name = "XrLabel50"
        XrLabel50.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel50.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel50.StylePriority.UseBorders = False
        XrLabel50.StylePriority.UseFont = False
        XrLabel50.Text = "Nosso Numero"
        '
        'XrPanel16
        '
        XrPanel16.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel16.CanGrow = False
        XrPanel16.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel79, XrLabel80})
        XrPanel16.Dpi = 254.0!
        XrPanel16.LocationFloat = New DevExpress.Utils.PointFloat(2.499932!, 2114.0!)
        XrPanel16.Name = "XrPanel16"
        XrPanel16.SizeF = New System.Drawing.SizeF(240.0!, 60.00006!)
        XrPanel16.StylePriority.UseBorders = False
        '
        'XrLabel79
        '
        XrLabel79.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel79.Dpi = 254.0!
        XrLabel79.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UsoBanco]")})
        XrLabel79.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel79.LocationFloat = New DevExpress.Utils.PointFloat(11.0!, 28.24975!)
        XrLabel79.Name = "XrLabel79"
        XrLabel79.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel79.SizeF = New System.Drawing.SizeF(204.0!, 22.0!)
        XrLabel79.StylePriority.UseBorders = False
        XrLabel79.StylePriority.UseFont = False
        XrLabel79.StylePriority.UseTextAlignment = False
        XrLabel79.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel80
        '
        XrLabel80.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel80.Dpi = 254.0!
        XrLabel80.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel80.LocationFloat = New DevExpress.Utils.PointFloat(11.0!, 3.750199!)
        XrLabel80.Name = "XrLabel80"
        XrLabel80.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel80.SizeF = New System.Drawing.SizeF(214.7915!, 22.0!)
        XrLabel80.StylePriority.UseBorders = False
        XrLabel80.StylePriority.UseFont = False
        XrLabel80.StylePriority.UseTextAlignment = False
        XrLabel80.Text = "Uso do Banco"
        XrLabel80.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel28
        '
        XrPanel28.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel28.CanGrow = False
        XrPanel28.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel77, XrLabel78})
        XrPanel28.Dpi = 254.0!
        XrPanel28.LocationFloat = New DevExpress.Utils.PointFloat(242.4998!, 2114.0!)
        XrPanel28.Name = "XrPanel28"
        XrPanel28.SizeF = New System.Drawing.SizeF(240.0!, 60.0!)
        XrPanel28.StylePriority.UseBorders = False
        '
        'XrLabel77
        '
        XrLabel77.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel77.Dpi = 254.0!
        XrLabel77.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CarteiraTipoCobranca]")})
        XrLabel77.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel77.LocationFloat = New DevExpress.Utils.PointFloat(11.64072!, 27.0002!)
        XrLabel77.Name = "XrLabel77"
        XrLabel77.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel77.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel77.StylePriority.UseBorders = False
        XrLabel77.StylePriority.UseFont = False
        XrLabel77.StylePriority.UseTextAlignment = False
        XrLabel77.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel78
        '
        XrLabel78.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel78.Dpi = 254.0!
        XrLabel78.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel78.LocationFloat = New DevExpress.Utils.PointFloat(11.64076!, 3.750225!)
        XrLabel78.Name = "XrLabel78"
        XrLabel78.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel78.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel78.StylePriority.UseBorders = False
        XrLabel78.StylePriority.UseFont = False
        XrLabel78.StylePriority.UseTextAlignment = False
        XrLabel78.Text = "Carteira"
        XrLabel78.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel29
        '
        XrPanel29.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel29.CanGrow = False
        XrPanel29.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel75, XrLabel76})
        XrPanel29.Dpi = 254.0!
        XrPanel29.LocationFloat = New DevExpress.Utils.PointFloat(482.4998!, 2114.25!)
        XrPanel29.Name = "XrPanel29"
        XrPanel29.SizeF = New System.Drawing.SizeF(209.9999!, 59.74951!)
        XrPanel29.StylePriority.UseBorders = False
        '
        'XrLabel75
        '
        XrLabel75.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel75.Dpi = 254.0!
        XrLabel75.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel75.LocationFloat = New DevExpress.Utils.PointFloat(15.42481!, 27.74979!)
        XrLabel75.Name = "XrLabel75"
        XrLabel75.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel75.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        XrLabel75.StylePriority.UseBorders = False
        XrLabel75.StylePriority.UseFont = False
        XrLabel75.StylePriority.UseTextAlignment = False
        XrLabel75.Text = "R$"
        XrLabel75.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel76
        '
        XrLabel76.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel76.Dpi = 254.0!
        XrLabel76.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel76.LocationFloat = New DevExpress.Utils.PointFloat(15.4248!, 4.500694!)
        XrLabel76.Name = "XrLabel76"
        XrLabel76.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel76.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        XrLabel76.StylePriority.UseBorders = False
        XrLabel76.StylePriority.UseFont = False
        XrLabel76.StylePriority.UseTextAlignment = False
        XrLabel76.Text = "Especie Moeda"
        XrLabel76.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel30
        '
        XrPanel30.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel30.CanGrow = False
        XrPanel30.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel73})
        XrPanel30.Dpi = 254.0!
        XrPanel30.LocationFloat = New DevExpress.Utils.PointFloat(692.4999!, 2114.0!)
        XrPanel30.Name = "XrPanel30"
        XrPanel30.SizeF = New System.Drawing.SizeF(310.0!, 59.99994!)
        XrPanel30.StylePriority.UseBorders = False
        '
        'XrLabel73
        '
        XrLabel73.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel73.CanGrow = False
        XrLabel73.Dpi = 254.0!
        XrLabel73.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel73.LocationFloat = New DevExpress.Utils.PointFloat(9.424738!, 4.000134!)
        XrLabel73.Name = "XrLabel73"
        XrLabel73.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel73.SizeF = New System.Drawing.SizeF(260.7722!, 22.00012!)
        XrLabel73.StylePriority.UseBorders = False
        XrLabel73.StylePriority.UseFont = False
        XrLabel73.StylePriority.UseTextAlignment = False
        XrLabel73.Text = "Quantidade Moeda"
        XrLabel73.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel73.WordWrap = False
        '
        'XrPanel31
        '
        XrPanel31.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel31.CanGrow = False
        XrPanel31.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel74})
        XrPanel31.Dpi = 254.0!
        XrPanel31.LocationFloat = New DevExpress.Utils.PointFloat(1002.5!, 2114.0!)
        XrPanel31.Name = "XrPanel31"
        XrPanel31.SizeF = New System.Drawing.SizeF(431.0001!, 59.99994!)
        XrPanel31.StylePriority.UseBorders = False
        '
        'XrLabel74
        '
        XrLabel74.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel74.CanGrow = False
        XrLabel74.Dpi = 254.0!
        XrLabel74.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel74.LocationFloat = New DevExpress.Utils.PointFloat(17.14435!, 4.0!)
        XrLabel74.Name = "XrLabel74"
        XrLabel74.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel74.SizeF = New System.Drawing.SizeF(260.7722!, 22.00012!)
        XrLabel74.StylePriority.UseBorders = False
        XrLabel74.StylePriority.UseFont = False
        XrLabel74.StylePriority.UseTextAlignment = False
        XrLabel74.Text = "Valor Moeda"
        XrLabel74.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel74.WordWrap = False
        '
        'XrPanel22
        '
        XrPanel22.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel22.CanGrow = False
        XrPanel22.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel51, XrLabel52})
        XrPanel22.Dpi = 254.0!
        XrPanel22.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 2079.25!)
        XrPanel22.Name = "XrPanel22"
        XrPanel22.SizeF = New System.Drawing.SizeF(446.5!, 62.0!)
        XrPanel22.StylePriority.UseBorders = False
        '
        'XrLabel51
        '
        XrLabel51.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel51.Dpi = 254.0!
        XrLabel51.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ValorDocumento]")})
        XrLabel51.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel51.LocationFloat = New DevExpress.Utils.PointFloat(96.99987!, 28.99982!)
        XrLabel51.Name = "XrLabel51"
        XrLabel51.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel51.SizeF = New System.Drawing.SizeF(331.7018!, 21.0!)
        XrLabel51.StylePriority.UseBorders = False
        XrLabel51.StylePriority.UseFont = False
        XrLabel51.StylePriority.UseTextAlignment = False
        XrLabel51.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        XrLabel51.TextFormatString = "{0:n2}"
        '
        'XrLabel52
        '
        XrLabel52.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel52.Dpi = 254.0!
        XrLabel52.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel52.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel52.Name = "XrLabel52"
        XrLabel52.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel52.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel52.StylePriority.UseBorders = False
        XrLabel52.StylePriority.UseFont = False
        XrLabel52.Text = "(=) Valor Documento"
        '
        'XrPanel14
        '
        XrPanel14.Borders = CType(DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom, DevExpress.XtraPrinting.BorderSide)
        XrPanel14.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel23, XrLabel15, XrLabel39, XrLabel38, XrLabel37, XrLabel36, XrLabel35, XrLabel34, XrLabel32})
        XrPanel14.Dpi = 254.0!
        XrPanel14.LocationFloat = New DevExpress.Utils.PointFloat(2.999964!, 2174.0!)
        XrPanel14.Name = "XrPanel14"
        XrPanel14.SizeF = New System.Drawing.SizeF(1430.5!, 237.4999!)
        XrPanel14.StylePriority.UseBorders = False
        '
        'XrLabel23
        '
        XrLabel23.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel23.CanGrow = False
        XrLabel23.Dpi = 254.0!
        XrLabel23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[MensagemProtesto] + NewLine() + " & Global.Microsoft.VisualBasic.ChrW(10) & "[MensagemLivre]")})
        XrLabel23.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(9.000197!, 158.9996!)
        XrLabel23.Multiline = True
        XrLabel23.Name = "XrLabel23"
        XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel23.SizeF = New System.Drawing.SizeF(1400.999!, 67.00035!)
        XrLabel23.StylePriority.UseBorders = False
        XrLabel23.StylePriority.UseFont = False
        XrLabel23.StylePriority.UseTextAlignment = False
        XrLabel23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel15
        '
        XrLabel15.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        XrLabel15.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel15.Dpi = 254.0!
        XrLabel15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LabelNotaEletronica]")})
        XrLabel15.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(935.9548!, 39.0002!)
        XrLabel15.Name = "XrLabel15"
        XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel15.SizeF = New System.Drawing.SizeF(194.0457!, 25.00017!)
        XrLabel15.StylePriority.UseBorderDashStyle = False
        XrLabel15.StylePriority.UseBorders = False
        XrLabel15.StylePriority.UseFont = False
        XrLabel15.Text = "XrLabel15"
        '
        'XrLabel39
        '
        XrLabel39.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel39.Dpi = 254.0!
        XrLabel39.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!)
        XrLabel39.LocationFloat = New DevExpress.Utils.PointFloat(5.999969!, 5.0!)
        XrLabel39.Name = "XrLabel39"
        XrLabel39.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel39.SizeF = New System.Drawing.SizeF(412.9998!, 25.85598!)
        XrLabel39.StylePriority.UseBorders = False
        XrLabel39.StylePriority.UseFont = False
        XrLabel39.StylePriority.UseTextAlignment = False
        XrLabel39.Text = "Texto de Responsabilidade do Beneficiário"
        XrLabel39.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel38
        '
        XrLabel38.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel38.CanGrow = False
        XrLabel38.Dpi = 254.0!
        XrLabel38.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mensagem3]")})
        XrLabel38.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel38.LocationFloat = New DevExpress.Utils.PointFloat(11.00002!, 119.0008!)
        XrLabel38.Name = "XrLabel38"
        XrLabel38.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel38.SizeF = New System.Drawing.SizeF(1399.0!, 25.00026!)
        XrLabel38.StylePriority.UseBorders = False
        XrLabel38.StylePriority.UseFont = False
        XrLabel38.StylePriority.UseTextAlignment = False
        XrLabel38.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel38.WordWrap = False
        '
        'XrLabel37
        '
        XrLabel37.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel37.CanGrow = False
        XrLabel37.Dpi = 254.0!
        XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mensagem2]")})
        XrLabel37.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(10.99997!, 78.00073!)
        XrLabel37.Name = "XrLabel37"
        XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel37.SizeF = New System.Drawing.SizeF(1399.0!, 25.00025!)
        XrLabel37.StylePriority.UseBorders = False
        XrLabel37.StylePriority.UseFont = False
        XrLabel37.StylePriority.UseTextAlignment = False
        XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel37.WordWrap = False
        '
        'XrLabel36
        '
        XrLabel36.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel36.CanGrow = False
        XrLabel36.Dpi = 254.0!
        XrLabel36.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mensagem1]")})
        XrLabel36.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel36.LocationFloat = New DevExpress.Utils.PointFloat(10.99997!, 39.00053!)
        XrLabel36.Name = "XrLabel36"
        XrLabel36.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel36.SizeF = New System.Drawing.SizeF(858.4979!, 25.00025!)
        XrLabel36.StylePriority.UseBorders = False
        XrLabel36.StylePriority.UseFont = False
        XrLabel36.StylePriority.UseTextAlignment = False
        XrLabel36.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel36.WordWrap = False
        '
        'XrLabel35
        '
        XrLabel35.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel35.Dpi = 254.0!
        XrLabel35.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosNfse]")})
        XrLabel35.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel35.LocationFloat = New DevExpress.Utils.PointFloat(1130.0!, 39.0002!)
        XrLabel35.Name = "XrLabel35"
        XrLabel35.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel35.SizeF = New System.Drawing.SizeF(297.5002!, 25.00026!)
        XrLabel35.StylePriority.UseBorders = False
        XrLabel35.StylePriority.UseFont = False
        XrLabel35.StylePriority.UseTextAlignment = False
        XrLabel35.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel34
        '
        XrLabel34.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel34.Dpi = 254.0!
        XrLabel34.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Duplicata]")})
        XrLabel34.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel34.LocationFloat = New DevExpress.Utils.PointFloat(1130.0!, 14.00044!)
        XrLabel34.Name = "XrLabel34"
        XrLabel34.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel34.SizeF = New System.Drawing.SizeF(297.5002!, 25.00025!)
        XrLabel34.StylePriority.UseBorders = False
        XrLabel34.StylePriority.UseFont = False
        XrLabel34.StylePriority.UseTextAlignment = False
        XrLabel34.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel32
        '
        XrLabel32.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel32.Dpi = 254.0!
        XrLabel32.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel32.LocationFloat = New DevExpress.Utils.PointFloat(935.9548!, 14.00052!)
        XrLabel32.Name = "XrLabel32"
        XrLabel32.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel32.SizeF = New System.Drawing.SizeF(194.0454!, 25.00021!)
        XrLabel32.StylePriority.UseBorders = False
        XrLabel32.StylePriority.UseFont = False
        XrLabel32.StylePriority.UseTextAlignment = False
        XrLabel32.Text = "Ref.Duplicata:"
        XrLabel32.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel23
        '
        XrPanel23.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel23.CanGrow = False
        XrPanel23.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel54})
        XrPanel23.Dpi = 254.0!
        XrPanel23.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 2141.5!)
        XrPanel23.Name = "XrPanel23"
        XrPanel23.SizeF = New System.Drawing.SizeF(446.5!, 60.0!)
        XrPanel23.StylePriority.UseBorders = False
        '
        'XrLabel54
        '
        XrLabel54.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel54.Dpi = 254.0!
        XrLabel54.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel54.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel54.Name = "XrLabel54"
        XrLabel54.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel54.SizeF = New System.Drawing.SizeF(313.9996!, 25.0!)
        XrLabel54.StylePriority.UseBorders = False
        XrLabel54.StylePriority.UseFont = False
        XrLabel54.Text = "(-) Desconto"
        '
        'XrPanel24
        '
        XrPanel24.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel24.CanGrow = False
        XrPanel24.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel56})
        XrPanel24.Dpi = 254.0!
        XrPanel24.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 2201.5!)
        XrPanel24.Name = "XrPanel24"
        XrPanel24.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        XrPanel24.StylePriority.UseBorders = False
        '
        'XrLabel56
        '
        XrLabel56.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel56.Dpi = 254.0!
        XrLabel56.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel56.LocationFloat = New DevExpress.Utils.PointFloat(8.999649!, 3.500321!)
        XrLabel56.Name = "XrLabel56"
        XrLabel56.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel56.SizeF = New System.Drawing.SizeF(342.4932!, 22.0!)
        XrLabel56.StylePriority.UseBorders = False
        XrLabel56.StylePriority.UseFont = False
        XrLabel56.Text = "(-) Outras Deduções/Abatimento"
        '
        'XrPanel25
        '
        XrPanel25.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel25.CanGrow = False
        XrPanel25.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel58})
        XrPanel25.Dpi = 254.0!
        XrPanel25.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 2251.5!)
        XrPanel25.Name = "XrPanel25"
        XrPanel25.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        XrPanel25.StylePriority.UseBorders = False
        '
        'XrLabel58
        '
        XrLabel58.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel58.Dpi = 254.0!
        XrLabel58.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel58.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel58.Name = "XrLabel58"
        XrLabel58.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel58.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel58.StylePriority.UseBorders = False
        XrLabel58.StylePriority.UseFont = False
        XrLabel58.Text = "(+) Mora/Multa/Juros"
        '
        'XrPanel26
        '
        XrPanel26.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel26.CanGrow = False
        XrPanel26.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel60})
        XrPanel26.Dpi = 254.0!
        XrPanel26.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 2301.5!)
        XrPanel26.Name = "XrPanel26"
        XrPanel26.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        XrPanel26.StylePriority.UseBorders = False
        '
        'XrLabel60
        '
        XrLabel60.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel60.Dpi = 254.0!
        XrLabel60.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel60.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel60.Name = "XrLabel60"
        XrLabel60.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel60.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        XrLabel60.StylePriority.UseBorders = False
        XrLabel60.StylePriority.UseFont = False
        XrLabel60.Text = "(+) Outros Acrescimos"
        '
        'XrPanel27
        '
        XrPanel27.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel27.CanGrow = False
        XrPanel27.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel62})
        XrPanel27.Dpi = 254.0!
        XrPanel27.LocationFloat = New DevExpress.Utils.PointFloat(1433.5!, 2351.5!)
        XrPanel27.Name = "XrPanel27"
        XrPanel27.SizeF = New System.Drawing.SizeF(446.5!, 60.0!)
        XrPanel27.StylePriority.UseBorders = False
        '
        'XrLabel62
        '
        XrLabel62.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel62.Dpi = 254.0!
        XrLabel62.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel62.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        XrLabel62.Name = "XrLabel62"
        XrLabel62.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel62.SizeF = New System.Drawing.SizeF(313.9996!, 21.0!)
        XrLabel62.StylePriority.UseBorders = False
        XrLabel62.StylePriority.UseFont = False
        XrLabel62.Text = "(=) Valor Cobrado"
        '
        'XrPanel12
        '
        XrPanel12.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel12.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel31, XrLabel30, XrLabel29, XrLabel28, XrLabel27})
        XrPanel12.Dpi = 254.0!
        XrPanel12.LocationFloat = New DevExpress.Utils.PointFloat(2.499847!, 2411.5!)
        XrPanel12.Name = "XrPanel12"
        XrPanel12.SizeF = New System.Drawing.SizeF(1877.5!, 99.99988!)
        XrPanel12.StylePriority.UseBorders = False
        '
        'XrLabel31
        '
        XrLabel31.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel31.Dpi = 254.0!
        XrLabel31.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.CnpjCpfCliente]")})
        XrLabel31.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel31.LocationFloat = New DevExpress.Utils.PointFloat(1147.58!, 8.000846!)
        XrLabel31.Name = "XrLabel31"
        XrLabel31.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel31.SizeF = New System.Drawing.SizeF(273.4204!, 24.99996!)
        XrLabel31.StylePriority.UseBorders = False
        XrLabel31.StylePriority.UseFont = False
        XrLabel31.StylePriority.UseTextAlignment = False
        XrLabel31.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel30
        '
        XrLabel30.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel30.Dpi = 254.0!
        XrLabel30.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnderecoSacado]")})
        XrLabel30.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel30.LocationFloat = New DevExpress.Utils.PointFloat(127.5798!, 37.5!)
        XrLabel30.Name = "XrLabel30"
        XrLabel30.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel30.SizeF = New System.Drawing.SizeF(1020.0!, 25.0!)
        XrLabel30.StylePriority.UseBorders = False
        XrLabel30.StylePriority.UseFont = False
        XrLabel30.StylePriority.UseTextAlignment = False
        XrLabel30.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel29
        '
        XrLabel29.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel29.CanGrow = False
        XrLabel29.Dpi = 254.0!
        XrLabel29.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sacado]")})
        XrLabel29.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel29.LocationFloat = New DevExpress.Utils.PointFloat(127.5798!, 8.000849!)
        XrLabel29.Name = "XrLabel29"
        XrLabel29.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel29.SizeF = New System.Drawing.SizeF(1020.0!, 25.0!)
        XrLabel29.StylePriority.UseBorders = False
        XrLabel29.StylePriority.UseFont = False
        XrLabel29.StylePriority.UseTextAlignment = False
        XrLabel29.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel29.WordWrap = False
        '
        'XrLabel28
        '
        XrLabel28.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel28.Dpi = 254.0!
        XrLabel28.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel28.LocationFloat = New DevExpress.Utils.PointFloat(11.0!, 69.00011!)
        XrLabel28.Name = "XrLabel28"
        XrLabel28.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel28.SizeF = New System.Drawing.SizeF(379.0!, 25.00009!)
        XrLabel28.StylePriority.UseBorders = False
        XrLabel28.StylePriority.UseFont = False
        XrLabel28.StylePriority.UseTextAlignment = False
        XrLabel28.Text = "Beneficiário Final:"
        XrLabel28.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel27
        '
        XrLabel27.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel27.Dpi = 254.0!
        XrLabel27.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel27.LocationFloat = New DevExpress.Utils.PointFloat(11.0!, 8.000404!)
        XrLabel27.Name = "XrLabel27"
        XrLabel27.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel27.SizeF = New System.Drawing.SizeF(116.5798!, 25.0!)
        XrLabel27.StylePriority.UseBorders = False
        XrLabel27.StylePriority.UseFont = False
        XrLabel27.StylePriority.UseTextAlignment = False
        XrLabel27.Text = "Pagador:"
        XrLabel27.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel7
        '
        XrPanel7.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        XrPanel7.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel33, XrBarCode1, XrLabel26})
        XrPanel7.Dpi = 254.0!
        XrPanel7.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2511.5!)
        XrPanel7.Name = "XrPanel7"
        XrPanel7.SizeF = New System.Drawing.SizeF(1880.0!, 176.7764!)
        XrPanel7.StylePriority.UseBorders = False
        '
        'XrLabel33
        '
        XrLabel33.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel33.Dpi = 254.0!
        XrLabel33.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!)
        XrLabel33.LocationFloat = New DevExpress.Utils.PointFloat(24.00001!, 4.0!)
        XrLabel33.Name = "XrLabel33"
        XrLabel33.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel33.SizeF = New System.Drawing.SizeF(1090.0!, 25.85596!)
        XrLabel33.StylePriority.UseBorders = False
        XrLabel33.StylePriority.UseFont = False
        XrLabel33.StylePriority.UseTextAlignment = False
        XrLabel33.Text = "[FraseReajuste]"
        XrLabel33.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrBarCode1
        '
        XrBarCode1.AutoModule = True
        XrBarCode1.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrBarCode1.Dpi = 254.0!
        XrBarCode1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoBarras]")})
        XrBarCode1.LocationFloat = New DevExpress.Utils.PointFloat(24.0!, 43.08496!)
        XrBarCode1.Module = 100.0!
        XrBarCode1.Name = "XrBarCode1"
        XrBarCode1.Padding = New DevExpress.XtraPrinting.PaddingInfo(25, 25, 0, 0, 254.0!)
        XrBarCode1.ShowText = False
        XrBarCode1.SizeF = New System.Drawing.SizeF(1090.0!, 108.6914!)
        XrBarCode1.StylePriority.UseBorders = False
        Interleaved2of5Generator1.CalcCheckSum = False
        Interleaved2of5Generator1.WideNarrowRatio = 3.0!
        XrBarCode1.Symbology = Interleaved2of5Generator1
        '
        'XrLabel26
        '
        XrLabel26.Borders = CType(0, DevExpress.XtraPrinting.BorderSide)
        XrLabel26.Dpi = 254.0!
        XrLabel26.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!)
        XrLabel26.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 4.0!)
        XrLabel26.Name = "XrLabel26"
        XrLabel26.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel26.SizeF = New System.Drawing.SizeF(412.9998!, 25.85598!)
        XrLabel26.StylePriority.UseBorders = False
        XrLabel26.StylePriority.UseFont = False
        XrLabel26.StylePriority.UseTextAlignment = False
        XrLabel26.Text = "Autenticação Mecânica - Ficha de Compensação"
        XrLabel26.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'TopMargin
        '
        TopMargin.Dpi = 254.0!
        TopMargin.HeightF = 100.0!
        TopMargin.Name = "TopMargin"
        TopMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        TopMargin.SnapLinePadding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        TopMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'BottomMargin
        '
        BottomMargin.Dpi = 254.0!
        BottomMargin.HeightF = 100.0!
        BottomMargin.Name = "BottomMargin"
        BottomMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        BottomMargin.SnapLinePadding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        BottomMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'LabelNotaEletronica
        '
        LabelNotaEletronica.Expression = "Iif([DadosNfse] == '', '' , 'Nota Eletrônica:')"
        LabelNotaEletronica.Name = "LabelNotaEletronica"
        '
        'PixCopiaCola
        '
        PixCopiaCola.Name = "PixCopiaCola"
        '
        'pixEmv
        '
        pixEmv.FieldType = DevExpress.XtraReports.UI.FieldType.[Boolean]
        pixEmv.Name = "pixEmv"
        '
        'BoletoDataSource
        '
        BoletoDataSource.DataSource = GetType(Models.Boleto)
        BoletoDataSource.Name = "BoletoDataSource"
        '
        'LayoutBoletoFatura
        '
        Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail, TopMargin, BottomMargin})
        CalculatedFields.AddRange(New DevExpress.XtraReports.UI.CalculatedField() {LabelNotaEletronica, PixCopiaCola, pixEmv})
        ComponentStorage.AddRange(New System.ComponentModel.IComponent() {BoletoDataSource})
        DataSource = BoletoDataSource
        Dpi = 254.0!
        Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Margins = New DevExpress.Drawing.DXMargins(110.0!, 110.0!, 100.0!, 100.0!)
        PageHeight = 2970
        PageWidth = 2100
        PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        SnapGridSize = 25.0!
        Version = "23.1"
        CType(BoletoDataSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

End Class
