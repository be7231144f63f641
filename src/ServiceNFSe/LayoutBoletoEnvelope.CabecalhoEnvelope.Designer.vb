Imports System.ComponentModel
Partial Public Class LayoutBoletoEnvelope
    Inherits DevExpress.XtraReports.UI.XtraReport

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        XrPanel8.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel8.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrPictureBox4, XrLabel88})
        XrPanel8.Dpi = 254.0!
        XrPanel8.LocationFloat = New DevExpress.Utils.PointFloat(2.499794!, 383.1585!)
        XrPanel8.Name = "XrPanel8"
        XrPanel8.SizeF = New System.Drawing.SizeF(1875.0!, 369.9999!)
        XrPanel8.StylePriority.UseBorders = False
        '
        'XrLabel88
        '
        XrLabel88.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel88.CanShrink = True
        XrLabel88.Dpi = 254.0!
        XrLabel88.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.DiscriminacaoServicos]")})
        XrLabel88.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel88.LocationFloat = New DevExpress.Utils.PointFloat(17.89911!, 19.0416!)
        XrLabel88.Multiline = True
        XrLabel88.Name = "XrLabel88"
        XrLabel88.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel88.SizeF = New System.Drawing.SizeF(1472.077!, 331.9167!)
        XrLabel88.StylePriority.UseBorders = False
        XrLabel88.StylePriority.UseFont = False
        '
        'XrLabel82
        '
        XrLabel82.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel82.Dpi = 254.0!
        XrLabel82.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.RazaoEmpresa]")})
        XrLabel82.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel82.LocationFloat = New DevExpress.Utils.PointFloat(217.3591!, 35.4502!)
        XrLabel82.Name = "XrLabel82"
        XrLabel82.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel82.SizeF = New System.Drawing.SizeF(1659.64!, 31.00001!)
        XrLabel82.StylePriority.UseBorders = False
        XrLabel82.StylePriority.UseFont = False
        XrLabel82.StylePriority.UseTextAlignment = False
        XrLabel82.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel83
        '
        XrLabel83.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel83.Dpi = 254.0!
        XrLabel83.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Remove([DadosAdicionais.CnpjImEmpresa], 24)")})
        XrLabel83.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        XrLabel83.LocationFloat = New DevExpress.Utils.PointFloat(217.3591!, 128.4502!)
        XrLabel83.Name = "XrLabel83"
        XrLabel83.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel83.SizeF = New System.Drawing.SizeF(1659.64!, 32.0!)
        XrLabel83.StylePriority.UseBorders = False
        XrLabel83.StylePriority.UseFont = False
        XrLabel83.StylePriority.UseTextAlignment = False
        XrLabel83.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel81
        '
        XrLabel81.AutoWidth = True
        XrLabel81.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel81.CanShrink = True
        XrLabel81.Dpi = 254.0!
        XrLabel81.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais].[CidadeEmpresa] + ' - ' + [DadosAdicionais].[EstadoEmpresa] + ' - CEP:" & " ' + " &
            "[DadosAdicionais].[CepEmpresa]")})
        XrLabel81.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        XrLabel81.LocationFloat = New DevExpress.Utils.PointFloat(217.3589!, 97.4502!)
        XrLabel81.Multiline = True
        XrLabel81.Name = "XrLabel81"
        XrLabel81.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel81.SizeF = New System.Drawing.SizeF(1659.64!, 30.99999!)
        XrLabel81.StylePriority.UseBorders = False
        XrLabel81.StylePriority.UseFont = False
        XrLabel81.StylePriority.UseTextAlignment = False
        XrLabel81.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel4
        '
        XrPanel4.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel4.BorderWidth = 1.0!
        XrPanel4.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel9, XrLabel7})
        XrPanel4.Dpi = 254.0!
        XrPanel4.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 202.4502!)
        XrPanel4.Name = "XrPanel4"
        XrPanel4.SizeF = New System.Drawing.SizeF(1453.0!, 120.0!)
        XrPanel4.StylePriority.UseBorders = False
        XrPanel4.StylePriority.UseBorderWidth = False
        '
        'XrLabel9
        '
        XrLabel9.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel9.CanGrow = False
        XrLabel9.Dpi = 254.0!
        XrLabel9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnderecoSacado]")})
        XrLabel9.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(2.999924!, 45.99995!)
        XrLabel9.Name = "XrLabel9"
        XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel9.SizeF = New System.Drawing.SizeF(1450.0!, 71.32515!)
        XrLabel9.StylePriority.UseBorders = False
        XrLabel9.StylePriority.UseFont = False
        XrLabel9.StylePriority.UseTextAlignment = False
        XrLabel9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel9.WordWrap = False
        '
        'XrLabel7
        '
        XrLabel7.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel7.CanGrow = False
        XrLabel7.Dpi = 254.0!
        XrLabel7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sacado]")})
        XrLabel7.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(3.000032!, 9.999954!)
        XrLabel7.Name = "XrLabel7"
        XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel7.SizeF = New System.Drawing.SizeF(1450.0!, 26.00002!)
        XrLabel7.StylePriority.UseBorders = False
        XrLabel7.StylePriority.UseFont = False
        XrLabel7.StylePriority.UseTextAlignment = False
        XrLabel7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        XrLabel7.WordWrap = False
        '
        'XrPanel6
        '
        XrPanel6.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrPanel6.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel21, XrLabel22})
        XrPanel6.Dpi = 254.0!
        XrPanel6.LocationFloat = New DevExpress.Utils.PointFloat(1453.0!, 262.4502!)
        XrPanel6.Name = "XrPanel6"
        XrPanel6.SizeF = New System.Drawing.SizeF(427.0!, 60.0!)
        XrPanel6.StylePriority.UseBorders = False
        '
        'XrLabel21
        '
        XrLabel21.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel21.CanGrow = False
        XrLabel21.Dpi = 254.0!
        XrLabel21.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DadosAdicionais.ValorTotal]")})
        XrLabel21.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(100.0002!, 25.99998!)
        XrLabel21.Name = "XrLabel21"
        XrLabel21.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel21.SizeF = New System.Drawing.SizeF(324.0!, 31.32512!)
        XrLabel21.StylePriority.UseBorders = False
        XrLabel21.StylePriority.UseFont = False
        XrLabel21.StylePriority.UseTextAlignment = False
        XrLabel21.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        XrLabel21.TextFormatString = "{0:R$ 0.00}"
        XrLabel21.WordWrap = False
        '
        'XrLabel22
        '
        XrLabel22.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrLabel22.CanGrow = False
        XrLabel22.Dpi = 254.0!
        XrLabel22.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!)
        XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(4.499878!, 3.144791!)
        XrLabel22.Name = "XrLabel22"
        XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel22.SizeF = New System.Drawing.SizeF(113.2266!, 22.85519!)
        XrLabel22.StylePriority.UseBorders = False
        XrLabel22.StylePriority.UseFont = False
        XrLabel22.Text = "Valor"
        XrLabel22.WordWrap = False
        '
        'XrLabel16
        '
        XrLabel16.Dpi = 254.0!
        XrLabel16.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(2.999966!, 334.0558!)
        XrLabel16.Name = "XrLabel16"
        XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        XrLabel16.SizeF = New System.Drawing.SizeF(1874.0!, 38.10266!)
        XrLabel16.StylePriority.UseFont = False
        XrLabel16.Text = "Descrição dos Itens:"
        '
        'TopMargin
        '
        TopMargin.Dpi = 254.0!
        TopMargin.HeightF = 0.0!
        TopMargin.Name = "TopMargin"
        TopMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        TopMargin.SnapLinePadding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 254.0!)
        TopMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'BottomMargin
        '
        BottomMargin.Dpi = 254.0!
        BottomMargin.HeightF = 210.0!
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
        pixEmv.FieldType = DevExpress.XtraReports.UI.FieldType.Boolean
        pixEmv.Name = "pixEmv"
        '
        'BoletoDataSource
        '
        BoletoDataSource.DataSource = GetType(Models.Boleto)
        Me.BoletoDataSource.Name = "BoletoDataSource"
        '
        'XrPictureBox4
        '
        Me.XrPictureBox4.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrPictureBox4.Dpi = 254.0!
        Me.XrPictureBox4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "Iif([pixEmv] = True, [QRCode], '')")})
        Me.XrPictureBox4.LocationFloat = New DevExpress.Utils.PointFloat(1499.299!, 13.85962!)
        Me.XrPictureBox4.Name = "XrPictureBox4"
        Me.XrPictureBox4.SizeF = New System.Drawing.SizeF(360.403!, 330.7657!)
        Me.XrPictureBox4.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        Me.XrPictureBox4.StylePriority.UseBorders = False
        '
        'LayoutBoletoEnvelope
        '
        Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail, TopMargin, BottomMargin})
        CalculatedFields.AddRange(New DevExpress.XtraReports.UI.CalculatedField() {LabelNotaEletronica, PixCopiaCola, pixEmv})
        ComponentStorage.AddRange(New System.ComponentModel.IComponent() {BoletoDataSource})
        DataSource = BoletoDataSource
        Dpi = 254.0!
        Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Margins = New DevExpress.Drawing.DXMargins(110.0!, 110.0!, 0.0!, 210.0!)
        PageHeight = 2970
        PageWidth = 2100
        PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        SnapGridSize = 25.0!
        Version = "23.1"
        CType(Me.BoletoDataSource, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
    End Sub

End Class
