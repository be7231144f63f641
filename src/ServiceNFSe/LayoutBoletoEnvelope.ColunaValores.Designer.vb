Partial Class LayoutBoletoEnvelope
    Inherits DevExpress.XtraReports.UI.XtraReport

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim Interleaved2of5Generator1 As DevExpress.XtraPrinting.BarCode.Interleaved2of5Generator = New DevExpress.XtraPrinting.BarCode.Interleaved2of5Generator()
        Me.XrLabel60.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel60.LocationFloat = New DevExpress.Utils.PointFloat(8.999649!, 3.500321!)
        Me.XrLabel60.Name = "XrLabel60"
        Me.XrLabel60.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel60.SizeF = New System.Drawing.SizeF(342.4932!, 22.0!)
        Me.XrLabel60.StylePriority.UseBorders = False
        Me.XrLabel60.StylePriority.UseFont = False
        Me.XrLabel60.Text = "(-) Outras Deduções/Abatimento"
        '
        'XrPanel28
        '
        Me.XrPanel28.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel28.CanGrow = False
        Me.XrPanel28.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel62})
        Me.XrPanel28.Dpi = 254.0!
        Me.XrPanel28.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1074.409!)
        Me.XrPanel28.Name = "XrPanel28"
        Me.XrPanel28.SizeF = New System.Drawing.SizeF(446.5001!, 60.24939!)
        Me.XrPanel28.StylePriority.UseBorders = False
        '
        'XrLabel62
        '
        Me.XrLabel62.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel62.Dpi = 254.0!
        Me.XrLabel62.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel62.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        Me.XrLabel62.Name = "XrLabel62"
        Me.XrLabel62.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel62.SizeF = New System.Drawing.SizeF(313.9996!, 25.0!)
        Me.XrLabel62.StylePriority.UseBorders = False
        Me.XrLabel62.StylePriority.UseFont = False
        Me.XrLabel62.Text = "(-) Desconto"
        '
        'XrPanel29
        '
        Me.XrPanel29.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel29.CanGrow = False
        Me.XrPanel29.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel63, Me.XrLabel64})
        Me.XrPanel29.Dpi = 254.0!
        Me.XrPanel29.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1012.409!)
        Me.XrPanel29.Name = "XrPanel29"
        Me.XrPanel29.SizeF = New System.Drawing.SizeF(446.5!, 62.0!)
        Me.XrPanel29.StylePriority.UseBorders = False
        '
        'XrLabel63
        '
        Me.XrLabel63.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel63.Dpi = 254.0!
        Me.XrLabel63.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ValorDocumento]")})
        Me.XrLabel63.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel63.LocationFloat = New DevExpress.Utils.PointFloat(108.2983!, 25.99976!)
        Me.XrLabel63.Name = "XrLabel63"
        Me.XrLabel63.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel63.SizeF = New System.Drawing.SizeF(331.7017!, 31.50037!)
        Me.XrLabel63.StylePriority.UseBorders = False
        Me.XrLabel63.StylePriority.UseFont = False
        Me.XrLabel63.StylePriority.UseTextAlignment = False
        Me.XrLabel63.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrLabel63.TextFormatString = "{0:n2}"
        '
        'XrLabel64
        '
        Me.XrLabel64.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel64.Dpi = 254.0!
        Me.XrLabel64.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel64.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        Me.XrLabel64.Name = "XrLabel64"
        Me.XrLabel64.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel64.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        Me.XrLabel64.StylePriority.UseBorders = False
        Me.XrLabel64.StylePriority.UseFont = False
        Me.XrLabel64.Text = "(=) Valor Docum"
        '
        'XrPanel30
        '
        Me.XrPanel30.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel30.CanGrow = False
        Me.XrPanel30.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel65, Me.XrLabel66})
        Me.XrPanel30.Dpi = 254.0!
        Me.XrPanel30.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 952.4089!)
        Me.XrPanel30.Name = "XrPanel30"
        Me.XrPanel30.SizeF = New System.Drawing.SizeF(446.5!, 60.0!)
        Me.XrPanel30.StylePriority.UseBorders = False
        '
        'XrLabel65
        '
        Me.XrLabel65.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel65.Dpi = 254.0!
        Me.XrLabel65.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NossoNumero]")})
        Me.XrLabel65.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel65.LocationFloat = New DevExpress.Utils.PointFloat(108.2982!, 23.99988!)
        Me.XrLabel65.Name = "XrLabel65"
        Me.XrLabel65.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel65.SizeF = New System.Drawing.SizeF(331.7017!, 31.50037!)
        Me.XrLabel65.StylePriority.UseBorders = False
        Me.XrLabel65.StylePriority.UseFont = False
        Me.XrLabel65.StylePriority.UseTextAlignment = False
        Me.XrLabel65.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel66
        '
        Me.XrLabel66.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel66.Dpi = 254.0!
        Me.XrLabel66.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel66.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 1.999878!)
        Me.XrLabel66.Name = "XrLabel66"
        Me.XrLabel66.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel66.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        Me.XrLabel66.StylePriority.UseBorders = False
        Me.XrLabel66.StylePriority.UseFont = False
        Me.XrLabel66.Text = "Nosso Numero"
        '
        'XrPanel31
        '
        Me.XrPanel31.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel31.CanGrow = False
        Me.XrPanel31.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel67, Me.XrLabel68})
        Me.XrPanel31.Dpi = 254.0!
        Me.XrPanel31.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 892.4088!)
        Me.XrPanel31.Name = "XrPanel31"
        Me.XrPanel31.SizeF = New System.Drawing.SizeF(446.4999!, 59.99994!)
        Me.XrPanel31.StylePriority.UseBorders = False
        '
        'XrLabel67
        '
        Me.XrLabel67.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel67.Dpi = 254.0!
        Me.XrLabel67.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoCedente]")})
        Me.XrLabel67.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel67.LocationFloat = New DevExpress.Utils.PointFloat(108.2982!, 23.23468!)
        Me.XrLabel67.Name = "XrLabel67"
        Me.XrLabel67.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel67.SizeF = New System.Drawing.SizeF(331.7015!, 31.76526!)
        Me.XrLabel67.StylePriority.UseBorders = False
        Me.XrLabel67.StylePriority.UseFont = False
        Me.XrLabel67.StylePriority.UseTextAlignment = False
        Me.XrLabel67.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel68
        '
        Me.XrLabel68.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel68.Dpi = 254.0!
        Me.XrLabel68.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel68.LocationFloat = New DevExpress.Utils.PointFloat(8.999649!, 1.23468!)
        Me.XrLabel68.Name = "XrLabel68"
        Me.XrLabel68.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel68.SizeF = New System.Drawing.SizeF(373.0221!, 22.0!)
        Me.XrLabel68.StylePriority.UseBorders = False
        Me.XrLabel68.StylePriority.UseFont = False
        Me.XrLabel68.Text = "Agência/Código do Beneficiário"
        '
        'XrPanel32
        '
        Me.XrPanel32.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel32.CanGrow = False
        Me.XrPanel32.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel69, Me.XrLabel70})
        Me.XrPanel32.Dpi = 254.0!
        Me.XrPanel32.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 842.1588!)
        Me.XrPanel32.Name = "XrPanel32"
        Me.XrPanel32.SizeF = New System.Drawing.SizeF(446.4999!, 50.25012!)
        Me.XrPanel32.StylePriority.UseBorders = False
        '
        'XrLabel69
        '
        Me.XrLabel69.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel69.Dpi = 254.0!
        Me.XrLabel69.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Vencimento]")})
        Me.XrLabel69.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel69.LocationFloat = New DevExpress.Utils.PointFloat(237.645!, 4.999939!)
        Me.XrLabel69.Name = "XrLabel69"
        Me.XrLabel69.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel69.SizeF = New System.Drawing.SizeF(202.355!, 40.00012!)
        Me.XrLabel69.StylePriority.UseBorders = False
        Me.XrLabel69.StylePriority.UseFont = False
        Me.XrLabel69.StylePriority.UseTextAlignment = False
        Me.XrLabel69.TextAlignment = DevExpress.XtraPrinting.TextAlignment.BottomRight
        Me.XrLabel69.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel70
        '
        Me.XrLabel70.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel70.Dpi = 254.0!
        Me.XrLabel70.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel70.LocationFloat = New DevExpress.Utils.PointFloat(8.999772!, 3.499947!)
        Me.XrLabel70.Name = "XrLabel70"
        Me.XrLabel70.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel70.SizeF = New System.Drawing.SizeF(159.2185!, 22.00003!)
        Me.XrLabel70.StylePriority.UseBorders = False
        Me.XrLabel70.StylePriority.UseFont = False
        Me.XrLabel70.Text = "Vencimento"
        '
        'XrPanel33
        '
        Me.XrPanel33.Borders = CType((DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel33.CanGrow = False
        Me.XrPanel33.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox1})
        Me.XrPanel33.Dpi = 254.0!
        Me.XrPanel33.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 763.1586!)
        Me.XrPanel33.Name = "XrPanel33"
        Me.XrPanel33.SizeF = New System.Drawing.SizeF(388.0!, 79.00018!)
        Me.XrPanel33.StylePriority.UseBorders = False
        '
        'XrPictureBox1
        '
        Me.XrPictureBox1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrPictureBox1.Dpi = 254.0!
        Me.XrPictureBox1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[LogoBanco]")})
        Me.XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(2.999955!, 3.000122!)
        Me.XrPictureBox1.Name = "XrPictureBox1"
        Me.XrPictureBox1.SizeF = New System.Drawing.SizeF(380.3758!, 65.99969!)
        Me.XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        Me.XrPictureBox1.StylePriority.UseBorders = False
        '
        'XrBarCode1
        '
        Me.XrBarCode1.AutoModule = True
        Me.XrBarCode1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrBarCode1.Dpi = 254.0!
        Me.XrBarCode1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoBarras]")})
        Me.XrBarCode1.LocationFloat = New DevExpress.Utils.PointFloat(62.80566!, 2267.352!)
        Me.XrBarCode1.Module = 100.0!
        Me.XrBarCode1.Name = "XrBarCode1"
        Me.XrBarCode1.Padding = New DevExpress.XtraPrinting.PaddingInfo(25, 25, 0, 0, 254.0!)
        Me.XrBarCode1.ShowText = False
        Me.XrBarCode1.SizeF = New System.Drawing.SizeF(1101.14!, 110.064!)
        Me.XrBarCode1.StylePriority.UseBorders = False
        Interleaved2of5Generator1.CalcCheckSum = False
        Interleaved2of5Generator1.WideNarrowRatio = 3.0!
        Me.XrBarCode1.Symbology = Interleaved2of5Generator1
        '
        'XrPanel58
        '
        Me.XrPanel58.Borders = CType((DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel58.CanGrow = False
        Me.XrPanel58.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox3})
        Me.XrPanel58.Dpi = 254.0!
        Me.XrPanel58.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 1551.67!)
        Me.XrPanel58.Name = "XrPanel58"
        Me.XrPanel58.SizeF = New System.Drawing.SizeF(388.0!, 79.00018!)
        Me.XrPanel58.StylePriority.UseBorders = False
        '
        'XrPictureBox3
        '
        Me.XrPictureBox3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrPictureBox3.Dpi = 254.0!
        Me.XrPictureBox3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[LogoBanco]")})
        Me.XrPictureBox3.LocationFloat = New DevExpress.Utils.PointFloat(2.999955!, 3.000122!)
        Me.XrPictureBox3.Name = "XrPictureBox3"
        Me.XrPictureBox3.SizeF = New System.Drawing.SizeF(380.3758!, 65.99969!)
        Me.XrPictureBox3.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        Me.XrPictureBox3.StylePriority.UseBorders = False
        '
        'XrPanel57
        '
        Me.XrPanel57.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel57.CanGrow = False
        Me.XrPanel57.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel118, Me.XrLabel119})
        Me.XrPanel57.Dpi = 254.0!
        Me.XrPanel57.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1630.67!)
        Me.XrPanel57.Name = "XrPanel57"
        Me.XrPanel57.SizeF = New System.Drawing.SizeF(446.4999!, 50.25012!)
        Me.XrPanel57.StylePriority.UseBorders = False
        '
        'XrLabel118
        '
        Me.XrLabel118.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel118.Dpi = 254.0!
        Me.XrLabel118.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Vencimento]")})
        Me.XrLabel118.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel118.LocationFloat = New DevExpress.Utils.PointFloat(237.645!, 4.999939!)
        Me.XrLabel118.Name = "XrLabel118"
        Me.XrLabel118.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel118.SizeF = New System.Drawing.SizeF(202.355!, 40.00012!)
        Me.XrLabel118.StylePriority.UseBorders = False
        Me.XrLabel118.StylePriority.UseFont = False
        Me.XrLabel118.StylePriority.UseTextAlignment = False
        Me.XrLabel118.TextAlignment = DevExpress.XtraPrinting.TextAlignment.BottomRight
        Me.XrLabel118.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel119
        '
        Me.XrLabel119.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel119.Dpi = 254.0!
        Me.XrLabel119.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel119.LocationFloat = New DevExpress.Utils.PointFloat(8.999772!, 3.499947!)
        Me.XrLabel119.Name = "XrLabel119"
        Me.XrLabel119.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel119.SizeF = New System.Drawing.SizeF(159.2185!, 22.00003!)
        Me.XrLabel119.StylePriority.UseBorders = False
        Me.XrLabel119.StylePriority.UseFont = False
        Me.XrLabel119.Text = "Vencimento"
        '
        'XrPanel56
        '
        Me.XrPanel56.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel56.CanGrow = False
        Me.XrPanel56.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel116, Me.XrLabel117})
        Me.XrPanel56.Dpi = 254.0!
        Me.XrPanel56.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1680.92!)
        Me.XrPanel56.Name = "XrPanel56"
        Me.XrPanel56.SizeF = New System.Drawing.SizeF(446.4999!, 59.99994!)
        Me.XrPanel56.StylePriority.UseBorders = False
        '
        'XrLabel116
        '
        Me.XrLabel116.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel116.Dpi = 254.0!
        Me.XrLabel116.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CodigoCedente]")})
        Me.XrLabel116.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel116.LocationFloat = New DevExpress.Utils.PointFloat(108.2982!, 23.23468!)
        Me.XrLabel116.Name = "XrLabel116"
        Me.XrLabel116.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel116.SizeF = New System.Drawing.SizeF(331.7015!, 31.76526!)
        Me.XrLabel116.StylePriority.UseBorders = False
        Me.XrLabel116.StylePriority.UseFont = False
        Me.XrLabel116.StylePriority.UseTextAlignment = False
        Me.XrLabel116.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel117
        '
        Me.XrLabel117.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel117.Dpi = 254.0!
        Me.XrLabel117.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel117.LocationFloat = New DevExpress.Utils.PointFloat(8.999649!, 1.23468!)
        Me.XrLabel117.Name = "XrLabel117"
        Me.XrLabel117.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel117.SizeF = New System.Drawing.SizeF(373.0221!, 22.0!)
        Me.XrLabel117.StylePriority.UseBorders = False
        Me.XrLabel117.StylePriority.UseFont = False
        Me.XrLabel117.Text = "Agência/Código do Beneficiário"
        '
        'XrPanel55
        '
        Me.XrPanel55.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel55.CanGrow = False
        Me.XrPanel55.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel114, Me.XrLabel115})
        Me.XrPanel55.Dpi = 254.0!
        Me.XrPanel55.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1740.92!)
        Me.XrPanel55.Name = "XrPanel55"
        Me.XrPanel55.SizeF = New System.Drawing.SizeF(446.5!, 60.0!)
        Me.XrPanel55.StylePriority.UseBorders = False
        '
        'XrLabel114
        '
        Me.XrLabel114.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel114.Dpi = 254.0!
        Me.XrLabel114.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NossoNumero]")})
        Me.XrLabel114.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel114.LocationFloat = New DevExpress.Utils.PointFloat(108.2982!, 23.99988!)
        Me.XrLabel114.Name = "XrLabel114"
        Me.XrLabel114.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel114.SizeF = New System.Drawing.SizeF(331.7017!, 31.50037!)
        Me.XrLabel114.StylePriority.UseBorders = False
        Me.XrLabel114.StylePriority.UseFont = False
        Me.XrLabel114.StylePriority.UseTextAlignment = False
        Me.XrLabel114.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrLabel115
        '
        Me.XrLabel115.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel115.Dpi = 254.0!
        Me.XrLabel115.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel115.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 1.999878!)
        Me.XrLabel115.Name = "XrLabel115"
        Me.XrLabel115.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel115.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        Me.XrLabel115.StylePriority.UseBorders = False
        Me.XrLabel115.StylePriority.UseFont = False
        Me.XrLabel115.Text = "Nosso Numero"
        '
        'XrPanel54
        '
        Me.XrPanel54.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel54.CanGrow = False
        Me.XrPanel54.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel112, Me.XrLabel113})
        Me.XrPanel54.Dpi = 254.0!
        Me.XrPanel54.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1800.92!)
        Me.XrPanel54.Name = "XrPanel54"
        Me.XrPanel54.SizeF = New System.Drawing.SizeF(446.5!, 62.0!)
        Me.XrPanel54.StylePriority.UseBorders = False
        '
        'XrLabel112
        '
        Me.XrLabel112.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel112.Dpi = 254.0!
        Me.XrLabel112.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ValorDocumento]")})
        Me.XrLabel112.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel112.LocationFloat = New DevExpress.Utils.PointFloat(108.2983!, 25.99976!)
        Me.XrLabel112.Name = "XrLabel112"
        Me.XrLabel112.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel112.SizeF = New System.Drawing.SizeF(331.7017!, 31.50037!)
        Me.XrLabel112.StylePriority.UseBorders = False
        Me.XrLabel112.StylePriority.UseFont = False
        Me.XrLabel112.StylePriority.UseTextAlignment = False
        Me.XrLabel112.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrLabel112.TextFormatString = "{0:n2}"
        '
        'XrLabel113
        '
        Me.XrLabel113.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel113.Dpi = 254.0!
        Me.XrLabel113.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel113.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        Me.XrLabel113.Name = "XrLabel113"
        Me.XrLabel113.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel113.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        Me.XrLabel113.StylePriority.UseBorders = False
        Me.XrLabel113.StylePriority.UseFont = False
        Me.XrLabel113.Text = "(=) Valor Docum"
        '
        'XrPanel53
        '
        Me.XrPanel53.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel53.CanGrow = False
        Me.XrPanel53.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel111})
        Me.XrPanel53.Dpi = 254.0!
        Me.XrPanel53.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1862.92!)
        Me.XrPanel53.Name = "XrPanel53"
        Me.XrPanel53.SizeF = New System.Drawing.SizeF(446.5001!, 60.24939!)
        Me.XrPanel53.StylePriority.UseBorders = False
        '
        'XrLabel111
        '
        Me.XrLabel111.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel111.Dpi = 254.0!
        Me.XrLabel111.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel111.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        Me.XrLabel111.Name = "XrLabel111"
        Me.XrLabel111.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel111.SizeF = New System.Drawing.SizeF(313.9996!, 25.0!)
        Me.XrLabel111.StylePriority.UseBorders = False
        Me.XrLabel111.StylePriority.UseFont = False
        Me.XrLabel111.Text = "(-) Desconto"
        '
        'XrPanel52
        '
        Me.XrPanel52.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel52.CanGrow = False
        Me.XrPanel52.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel110})
        Me.XrPanel52.Dpi = 254.0!
        Me.XrPanel52.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1923.17!)
        Me.XrPanel52.Name = "XrPanel52"
        Me.XrPanel52.SizeF = New System.Drawing.SizeF(446.5!, 49.99902!)
        Me.XrPanel52.StylePriority.UseBorders = False
        '
        'XrLabel110
        '
        Me.XrLabel110.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel110.Dpi = 254.0!
        Me.XrLabel110.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel110.LocationFloat = New DevExpress.Utils.PointFloat(8.999649!, 3.500321!)
        Me.XrLabel110.Name = "XrLabel110"
        Me.XrLabel110.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel110.SizeF = New System.Drawing.SizeF(342.4932!, 22.0!)
        Me.XrLabel110.StylePriority.UseBorders = False
        Me.XrLabel110.StylePriority.UseFont = False
        Me.XrLabel110.Text = "(-) Outras Deduções/Abatimento"
        '
        'XrPanel51
        '
        Me.XrPanel51.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel51.CanGrow = False
        Me.XrPanel51.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel109})
        Me.XrPanel51.Dpi = 254.0!
        Me.XrPanel51.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 1973.169!)
        Me.XrPanel51.Name = "XrPanel51"
        Me.XrPanel51.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        Me.XrPanel51.StylePriority.UseBorders = False
        '
        'XrLabel109
        '
        Me.XrLabel109.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel109.Dpi = 254.0!
        Me.XrLabel109.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel109.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        Me.XrLabel109.Name = "XrLabel109"
        Me.XrLabel109.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel109.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        Me.XrLabel109.StylePriority.UseBorders = False
        Me.XrLabel109.StylePriority.UseFont = False
        Me.XrLabel109.Text = "(+) Mora/Multa/Juros"
        '
        'XrPanel50
        '
        Me.XrPanel50.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel50.CanGrow = False
        Me.XrPanel50.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel108})
        Me.XrPanel50.Dpi = 254.0!
        Me.XrPanel50.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 2023.169!)
        Me.XrPanel50.Name = "XrPanel50"
        Me.XrPanel50.SizeF = New System.Drawing.SizeF(446.5!, 50.0!)
        Me.XrPanel50.StylePriority.UseBorders = False
        '
        'XrLabel108
        '
        Me.XrLabel108.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel108.Dpi = 254.0!
        Me.XrLabel108.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel108.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        Me.XrLabel108.Name = "XrLabel108"
        Me.XrLabel108.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel108.SizeF = New System.Drawing.SizeF(313.9996!, 22.0!)
        Me.XrLabel108.StylePriority.UseBorders = False
        Me.XrLabel108.StylePriority.UseFont = False
        Me.XrLabel108.Text = "(+) Outros Acrescimos"
        '
        'XrPanel49
        '
        Me.XrPanel49.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel49.CanGrow = False
        Me.XrPanel49.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel107})
        Me.XrPanel49.Dpi = 254.0!
        Me.XrPanel49.LocationFloat = New DevExpress.Utils.PointFloat(1431.0!, 2073.169!)
        Me.XrPanel49.Name = "XrPanel49"
        Me.XrPanel49.SizeF = New System.Drawing.SizeF(446.5001!, 60.0!)
        Me.XrPanel49.StylePriority.UseBorders = False
        '
        'XrLabel107
        '
        Me.XrLabel107.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel107.Dpi = 254.0!
        Me.XrLabel107.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel107.LocationFloat = New DevExpress.Utils.PointFloat(8.999767!, 3.499981!)
        Me.XrLabel107.Name = "XrLabel107"
        Me.XrLabel107.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel107.SizeF = New System.Drawing.SizeF(313.9996!, 21.0!)
        Me.XrLabel107.StylePriority.UseBorders = False
        Me.XrLabel107.StylePriority.UseFont = False
        Me.XrLabel107.Text = "(=) Valor Cobrado"
        '
        'XrPanel48
        '
        Me.XrPanel48.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel48.CanGrow = False
        Me.XrPanel48.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel105, Me.XrLabel106})
        Me.XrPanel48.Dpi = 254.0!
        Me.XrPanel48.LocationFloat = New DevExpress.Utils.PointFloat(1080.0!, 1775.67!)
        Me.XrPanel48.Name = "XrPanel48"
        Me.XrPanel48.SizeF = New System.Drawing.SizeF(351.0!, 60.0!)
        Me.XrPanel48.StylePriority.UseBorders = False
        '
        'XrLabel105
        '
        Me.XrLabel105.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel105.Dpi = 254.0!
        Me.XrLabel105.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Emissao]")})
        Me.XrLabel105.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel105.LocationFloat = New DevExpress.Utils.PointFloat(181.1895!, 28.2495!)
        Me.XrLabel105.Name = "XrLabel105"
        Me.XrLabel105.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel105.SizeF = New System.Drawing.SizeF(159.8106!, 22.0!)
        Me.XrLabel105.StylePriority.UseBorders = False
        Me.XrLabel105.StylePriority.UseFont = False
        Me.XrLabel105.StylePriority.UseTextAlignment = False
        Me.XrLabel105.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel105.TextFormatString = "{0:dd/MM/yyyy}"
        '
        'XrLabel106
        '
        Me.XrLabel106.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel106.Dpi = 254.0!
        Me.XrLabel106.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel106.LocationFloat = New DevExpress.Utils.PointFloat(15.99982!, 2.750199!)
        Me.XrLabel106.Name = "XrLabel106"
        Me.XrLabel106.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel106.SizeF = New System.Drawing.SizeF(266.878!, 22.00018!)
        Me.XrLabel106.StylePriority.UseBorders = False
        Me.XrLabel106.StylePriority.UseFont = False
        Me.XrLabel106.StylePriority.UseTextAlignment = False
        Me.XrLabel106.Text = "Dt. Proc."
        Me.XrLabel106.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel47
        '
        Me.XrPanel47.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel47.CanGrow = False
        Me.XrPanel47.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel103, Me.XrLabel104})
        Me.XrPanel47.Dpi = 254.0!
        Me.XrPanel47.LocationFloat = New DevExpress.Utils.PointFloat(839.9999!, 1775.67!)
        Me.XrPanel47.Name = "XrPanel47"
        Me.XrPanel47.SizeF = New System.Drawing.SizeF(240.0!, 60.0!)
        Me.XrPanel47.StylePriority.UseBorders = False
        '
        'XrLabel103
        '
        Me.XrLabel103.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel103.Dpi = 254.0!
        Me.XrLabel103.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Aceite] = 'N', 'Não', 'Sim')")})
        Me.XrLabel103.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel103.LocationFloat = New DevExpress.Utils.PointFloat(17.0!, 27.24979!)
        Me.XrLabel103.Name = "XrLabel103"
        Me.XrLabel103.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel103.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        Me.XrLabel103.StylePriority.UseBorders = False
        Me.XrLabel103.StylePriority.UseFont = False
        Me.XrLabel103.StylePriority.UseTextAlignment = False
        Me.XrLabel103.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel104
        '
        Me.XrLabel104.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel104.Dpi = 254.0!
        Me.XrLabel104.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel104.LocationFloat = New DevExpress.Utils.PointFloat(17.0!, 2.75024!)
        Me.XrLabel104.Name = "XrLabel104"
        Me.XrLabel104.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel104.SizeF = New System.Drawing.SizeF(167.1504!, 22.00006!)
        Me.XrLabel104.StylePriority.UseBorders = False
        Me.XrLabel104.StylePriority.UseFont = False
        Me.XrLabel104.StylePriority.UseTextAlignment = False
        Me.XrLabel104.Text = "Aceite"
        Me.XrLabel104.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel46
        '
        Me.XrPanel46.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrPanel46.CanGrow = False
        Me.XrPanel46.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel101, Me.XrLabel102})
        Me.XrPanel46.Dpi = 254.0!
        Me.XrPanel46.LocationFloat = New DevExpress.Utils.PointFloat(579.9997!, 1775.67!)
        Me.XrPanel46.Name = "XrPanel46"
        Me.XrPanel46.SizeF = New System.Drawing.SizeF(260.0!, 60.00018!)
        Me.XrPanel46.StylePriority.UseBorders = False
        '
        'XrLabel101
        '
        Me.XrLabel101.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel101.Dpi = 254.0!
        Me.XrLabel101.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Especie]")})
        Me.XrLabel101.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel101.LocationFloat = New DevExpress.Utils.PointFloat(16.0!, 26.00006!)
        Me.XrLabel101.Name = "XrLabel101"
        Me.XrLabel101.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel101.SizeF = New System.Drawing.SizeF(156.359!, 22.0!)
        Me.XrLabel101.StylePriority.UseBorders = False
        Me.XrLabel101.StylePriority.UseFont = False
        Me.XrLabel101.StylePriority.UseTextAlignment = False
        Me.XrLabel101.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel102
        '
        Me.XrLabel102.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel102.CanGrow = False
        Me.XrLabel102.Dpi = 254.0!
        Me.XrLabel102.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        Me.XrLabel102.LocationFloat = New DevExpress.Utils.PointFloat(16.0!, 2.750225!)
        Me.XrLabel102.Name = "XrLabel102"
    End Sub

End Class
