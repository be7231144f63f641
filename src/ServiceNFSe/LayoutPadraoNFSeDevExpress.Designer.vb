Partial Class LayoutPadraoNFSeDevExpress
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LayoutPadraoNFSeDevExpress))
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrPanel1 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label61 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label74 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label63 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel5 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.pictureBox2 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.label22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label23 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label21 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label19 = New DevExpress.XtraReports.UI.XRLabel()
        Me.richText1 = New DevExpress.XtraReports.UI.XRRichText()
        Me.label18 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel7 = New DevExpress.XtraReports.UI.XRPanel()
        Me.richText4 = New DevExpress.XtraReports.UI.XRRichText()
        Me.label53 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel19 = New DevExpress.XtraReports.UI.XRPanel()
        Me.richText3 = New DevExpress.XtraReports.UI.XRRichText()
        Me.panel6 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label50 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label51 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label24 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label25 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label26 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label27 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label28 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label29 = New DevExpress.XtraReports.UI.XRLabel()
        Me.richText2 = New DevExpress.XtraReports.UI.XRRichText()
        Me.label30 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label31 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label32 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label33 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label34 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label35 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label36 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label48 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel12 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel40 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel35 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel38 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel36 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel39 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label49 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel21 = New DevExpress.XtraReports.UI.XRPanel()
        Me.panel30 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label89 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label90 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel27 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label66 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label67 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel26 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label62 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label65 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel25 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label58 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label60 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel14 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label57 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label46 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel28 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label68 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label69 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label40 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel1 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.label45 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label78 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label83 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label79 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label77 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label80 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label81 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label76 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.pictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.label3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel24 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel23 = New DevExpress.XtraReports.UI.XRPanel()
        Me.richText7 = New DevExpress.XtraReports.UI.XRRichText()
        Me.richText9 = New DevExpress.XtraReports.UI.XRRichText()
        Me.panel29 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label41 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel18 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel19 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label42 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel8 = New DevExpress.XtraReports.UI.XRPanel()
        Me.panel4 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel3 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.panel2 = New DevExpress.XtraReports.UI.XRPanel()
        Me.label5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.NfseWSService1 = New ServiceNFSe.BHISSDIGITAL_BeloHorizonte_H.NfseWSService()
        Me.NfseService1 = New ServiceNFSe.SIMPLISS_Araras_P.NfseService()
        Me.objectDataSource1 = New DevExpress.DataAccess.ObjectBinding.ObjectDataSource(Me.components)
        Me.ObjectDataSource2 = New DevExpress.DataAccess.ObjectBinding.ObjectDataSource(Me.components)
        CType(Me.richText1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.richText4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.richText3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.richText2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.richText7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.richText9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.objectDataSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ObjectDataSource2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPanel1, Me.panel5, Me.panel7, Me.panel19, Me.panel6, Me.panel12, Me.panel21, Me.panel1, Me.panel24, Me.panel23, Me.panel29, Me.panel8})
        Me.Detail.HeightF = 909.5674!
        Me.Detail.Name = "Detail"
        Me.Detail.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrPanel1
        '
        Me.XrPanel1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrPanel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label61, Me.label74, Me.label63, Me.XrLabel12, Me.XrLabel22, Me.XrLabel20, Me.XrLabel7})
        Me.XrPanel1.LocationFloat = New DevExpress.Utils.PointFloat(67.53376!, 772.8787!)
        Me.XrPanel1.Name = "XrPanel1"
        Me.XrPanel1.SizeF = New System.Drawing.SizeF(667.9039!, 85.9071!)
        Me.XrPanel1.StylePriority.UseBorders = False
        '
        'label61
        '
        Me.label61.BorderColor = System.Drawing.Color.Transparent
        Me.label61.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.label61.CanGrow = False
        Me.label61.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label61.LocationFloat = New DevExpress.Utils.PointFloat(1.549675!, 65.86328!)
        Me.label61.Multiline = True
        Me.label61.Name = "label61"
        Me.label61.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label61.SizeF = New System.Drawing.SizeF(663.5465!, 17.36115!)
        Me.label61.StylePriority.UseBorderColor = False
        Me.label61.StylePriority.UseBorders = False
        Me.label61.StylePriority.UseFont = False
        Me.label61.StylePriority.UseTextAlignment = False
        Me.label61.Text = "OBS. Este espelho não corresponde a um documento fiscal. A NFS-e pode ser consulta" &
    "da junto ao site da prefeitura." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.label61.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'label74
        '
        Me.label74.BorderColor = System.Drawing.Color.Transparent
        Me.label74.CanGrow = False
        Me.label74.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota].[MunicipioIncidencia]")})
        Me.label74.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.label74.LocationFloat = New DevExpress.Utils.PointFloat(140.9233!, 34.5965!)
        Me.label74.Multiline = True
        Me.label74.Name = "label74"
        Me.label74.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label74.SizeF = New System.Drawing.SizeF(153.9216!, 15.36121!)
        Me.label74.StylePriority.UseBorderColor = False
        Me.label74.StylePriority.UseFont = False
        '
        'label63
        '
        Me.label63.BorderColor = System.Drawing.Color.Transparent
        Me.label63.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label63.CanGrow = False
        Me.label63.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.label63.LocationFloat = New DevExpress.Utils.PointFloat(1.549675!, 34.5965!)
        Me.label63.Multiline = True
        Me.label63.Name = "label63"
        Me.label63.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label63.SizeF = New System.Drawing.SizeF(139.3736!, 15.36108!)
        Me.label63.StylePriority.UseBorderColor = False
        Me.label63.StylePriority.UseBorders = False
        Me.label63.StylePriority.UseFont = False
        Me.label63.StylePriority.UseTextAlignment = False
        Me.label63.Text = "Muncípio Incidência do ISS:"
        Me.label63.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel12
        '
        Me.XrLabel12.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel12.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Empresa.OptanteSimples] == True, 'Documento emitido por ME ou EPP Optante Sim" &
            "ples Nacional', '')")})
        Me.XrLabel12.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(1.549675!, 19.29333!)
        Me.XrLabel12.Multiline = True
        Me.XrLabel12.Name = "XrLabel12"
        Me.XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel12.SizeF = New System.Drawing.SizeF(659.4731!, 15.30304!)
        Me.XrLabel12.StylePriority.UseBorderColor = False
        Me.XrLabel12.StylePriority.UseBorders = False
        Me.XrLabel12.StylePriority.UseFont = False
        '
        'XrLabel22
        '
        Me.XrLabel22.BackColor = System.Drawing.Color.Silver
        Me.XrLabel22.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel22.CanGrow = False
        Me.XrLabel22.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(1.436317!, 1.484314!)
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(665.2651!, 13.55396!)
        Me.XrLabel22.StylePriority.UseBackColor = False
        Me.XrLabel22.StylePriority.UseBorders = False
        Me.XrLabel22.StylePriority.UseFont = False
        Me.XrLabel22.StylePriority.UseTextAlignment = False
        Me.XrLabel22.Text = "INFORMAÇÕES COMPLEMENTARES"
        Me.XrLabel22.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrLabel22.WordWrap = False
        '
        'XrLabel20
        '
        Me.XrLabel20.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota].[MunicipioPrestacaoServico]")})
        Me.XrLabel20.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(157.6146!, 49.95776!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(231.8511!, 15.90552!)
        Me.XrLabel20.StylePriority.UseBorders = False
        Me.XrLabel20.StylePriority.UseFont = False
        Me.XrLabel20.Text = "XrLabel20"
        '
        'XrLabel7
        '
        Me.XrLabel7.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel7.CanGrow = False
        Me.XrLabel7.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(1.499588!, 49.95801!)
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(156.115!, 15.90521!)
        Me.XrLabel7.StylePriority.UseBorders = False
        Me.XrLabel7.StylePriority.UseFont = False
        Me.XrLabel7.Text = "Município Prestação do Serviço:"
        Me.XrLabel7.WordWrap = False
        '
        'panel5
        '
        Me.panel5.BorderColor = System.Drawing.Color.Black
        Me.panel5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel5.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2, Me.pictureBox2, Me.label22, Me.label23, Me.label20, Me.label21, Me.label17, Me.label19, Me.richText1, Me.label18, Me.label16, Me.label15, Me.label14, Me.label13, Me.label12, Me.label11, Me.label10})
        Me.panel5.LocationFloat = New DevExpress.Utils.PointFloat(67.53403!, 165.3494!)
        Me.panel5.Name = "panel5"
        Me.panel5.SizeF = New System.Drawing.SizeF(667.8693!, 131.1968!)
        Me.panel5.StylePriority.UseBorderColor = False
        Me.panel5.StylePriority.UseBorders = False
        '
        'XrLine2
        '
        Me.XrLine2.BorderColor = System.Drawing.Color.Transparent
        Me.XrLine2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLine2.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(106.962!, 13.56693!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(3.333344!, 117.6299!)
        Me.XrLine2.StylePriority.UseBorderColor = False
        Me.XrLine2.StylePriority.UseBorders = False
        '
        'pictureBox2
        '
        Me.pictureBox2.BorderColor = System.Drawing.Color.Transparent
        Me.pictureBox2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.pictureBox2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[Configuracao].[LogoEmpresa]")})
        Me.pictureBox2.LocationFloat = New DevExpress.Utils.PointFloat(1.826965!, 15.86407!)
        Me.pictureBox2.Name = "pictureBox2"
        Me.pictureBox2.SizeF = New System.Drawing.SizeF(105.1351!, 111.8556!)
        Me.pictureBox2.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        Me.pictureBox2.StylePriority.UseBorderColor = False
        Me.pictureBox2.StylePriority.UseBorders = False
        '
        'label22
        '
        Me.label22.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label22.CanGrow = False
        Me.label22.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label22.LocationFloat = New DevExpress.Utils.PointFloat(519.9272!, 101.2684!)
        Me.label22.Name = "label22"
        Me.label22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label22.SizeF = New System.Drawing.SizeF(44.46631!, 12.61484!)
        Me.label22.StylePriority.UseBorders = False
        Me.label22.StylePriority.UseFont = False
        Me.label22.Text = "Telefone:"
        Me.label22.WordWrap = False
        '
        'label23
        '
        Me.label23.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label23.CanGrow = False
        Me.label23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Empresa.Telefone]")})
        Me.label23.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label23.LocationFloat = New DevExpress.Utils.PointFloat(564.4449!, 101.2684!)
        Me.label23.Name = "label23"
        Me.label23.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label23.SizeF = New System.Drawing.SizeF(102.0458!, 12.61486!)
        Me.label23.StylePriority.UseBorders = False
        Me.label23.StylePriority.UseFont = False
        Me.label23.Text = "label15"
        Me.label23.WordWrap = False
        '
        'label20
        '
        Me.label20.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label20.CanGrow = False
        Me.label20.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label20.LocationFloat = New DevExpress.Utils.PointFloat(346.4467!, 102.0559!)
        Me.label20.Name = "label20"
        Me.label20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label20.SizeF = New System.Drawing.SizeF(19.78888!, 12.61482!)
        Me.label20.StylePriority.UseBorders = False
        Me.label20.StylePriority.UseFont = False
        Me.label20.Text = "UF:"
        Me.label20.WordWrap = False
        '
        'label21
        '
        Me.label21.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label21.CanGrow = False
        Me.label21.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Empresa.Estado]")})
        Me.label21.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label21.LocationFloat = New DevExpress.Utils.PointFloat(366.2355!, 102.0559!)
        Me.label21.Name = "label21"
        Me.label21.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label21.SizeF = New System.Drawing.SizeF(55.32236!, 12.61482!)
        Me.label21.StylePriority.UseBorders = False
        Me.label21.StylePriority.UseFont = False
        Me.label21.Text = "label15"
        Me.label21.WordWrap = False
        '
        'label17
        '
        Me.label17.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label17.CanGrow = False
        Me.label17.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label17.LocationFloat = New DevExpress.Utils.PointFloat(367.3198!, 50.50575!)
        Me.label17.Name = "label17"
        Me.label17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label17.SizeF = New System.Drawing.SizeF(91.28751!, 12.61483!)
        Me.label17.StylePriority.UseBorders = False
        Me.label17.StylePriority.UseFont = False
        Me.label17.Text = "Inscrição Municipal:"
        Me.label17.WordWrap = False
        '
        'label19
        '
        Me.label19.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label19.CanGrow = False
        Me.label19.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Empresa.IM]")})
        Me.label19.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label19.LocationFloat = New DevExpress.Utils.PointFloat(458.6073!, 50.50563!)
        Me.label19.Name = "label19"
        Me.label19.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label19.SizeF = New System.Drawing.SizeF(168.7499!, 12.61484!)
        Me.label19.StylePriority.UseBorders = False
        Me.label19.StylePriority.UseFont = False
        Me.label19.Text = "label15"
        Me.label19.WordWrap = False
        '
        'richText1
        '
        Me.richText1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.richText1.CanGrow = False
        Me.richText1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.75!)
        Me.richText1.LocationFloat = New DevExpress.Utils.PointFloat(157.7856!, 77.19534!)
        Me.richText1.Name = "richText1"
        Me.richText1.SerializableRtfString = resources.GetString("richText1.SerializableRtfString")
        Me.richText1.SizeF = New System.Drawing.SizeF(508.6264!, 12.61481!)
        Me.richText1.StylePriority.UseBorders = False
        Me.richText1.StylePriority.UseFont = False
        '
        'label18
        '
        Me.label18.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label18.CanGrow = False
        Me.label18.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Empresa.Cidade]")})
        Me.label18.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label18.LocationFloat = New DevExpress.Utils.PointFloat(159.0109!, 102.0559!)
        Me.label18.Name = "label18"
        Me.label18.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label18.SizeF = New System.Drawing.SizeF(168.75!, 12.61484!)
        Me.label18.StylePriority.UseBorders = False
        Me.label18.StylePriority.UseFont = False
        Me.label18.Text = "label15"
        Me.label18.WordWrap = False
        '
        'label16
        '
        Me.label16.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label16.CanGrow = False
        Me.label16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Empresa.CNPJ]")})
        Me.label16.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label16.LocationFloat = New DevExpress.Utils.PointFloat(161.7643!, 50.50565!)
        Me.label16.Name = "label16"
        Me.label16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label16.SizeF = New System.Drawing.SizeF(168.75!, 12.61484!)
        Me.label16.StylePriority.UseBorders = False
        Me.label16.StylePriority.UseFont = False
        Me.label16.Text = "label15"
        Me.label16.WordWrap = False
        '
        'label15
        '
        Me.label15.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label15.BorderWidth = 1.0!
        Me.label15.CanGrow = False
        Me.label15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Empresa.RazaoSocial]")})
        Me.label15.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label15.LocationFloat = New DevExpress.Utils.PointFloat(201.5283!, 22.91673!)
        Me.label15.Name = "label15"
        Me.label15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label15.SizeF = New System.Drawing.SizeF(465.1729!, 12.61482!)
        Me.label15.StylePriority.UseBorders = False
        Me.label15.StylePriority.UseBorderWidth = False
        Me.label15.StylePriority.UseFont = False
        Me.label15.Text = "label15"
        Me.label15.WordWrap = False
        '
        'label14
        '
        Me.label14.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label14.CanGrow = False
        Me.label14.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label14.LocationFloat = New DevExpress.Utils.PointFloat(110.2953!, 102.0559!)
        Me.label14.Name = "label14"
        Me.label14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label14.SizeF = New System.Drawing.SizeF(48.71558!, 12.61478!)
        Me.label14.StylePriority.UseBorders = False
        Me.label14.StylePriority.UseFont = False
        Me.label14.Text = "Município:"
        Me.label14.WordWrap = False
        '
        'label13
        '
        Me.label13.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label13.CanGrow = False
        Me.label13.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label13.LocationFloat = New DevExpress.Utils.PointFloat(110.2953!, 77.19534!)
        Me.label13.Name = "label13"
        Me.label13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label13.SizeF = New System.Drawing.SizeF(47.49022!, 12.61481!)
        Me.label13.StylePriority.UseBorders = False
        Me.label13.StylePriority.UseFont = False
        Me.label13.Text = "Endereço:"
        Me.label13.WordWrap = False
        '
        'label12
        '
        Me.label12.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label12.CanGrow = False
        Me.label12.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label12.LocationFloat = New DevExpress.Utils.PointFloat(110.8322!, 50.50563!)
        Me.label12.Name = "label12"
        Me.label12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label12.SizeF = New System.Drawing.SizeF(50.93204!, 12.61484!)
        Me.label12.StylePriority.UseBorders = False
        Me.label12.StylePriority.UseFont = False
        Me.label12.Text = "CPF/CNPJ:"
        Me.label12.WordWrap = False
        '
        'label11
        '
        Me.label11.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label11.CanGrow = False
        Me.label11.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label11.LocationFloat = New DevExpress.Utils.PointFloat(110.8322!, 22.9167!)
        Me.label11.Name = "label11"
        Me.label11.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label11.SizeF = New System.Drawing.SizeF(90.6961!, 12.61484!)
        Me.label11.StylePriority.UseBorders = False
        Me.label11.StylePriority.UseFont = False
        Me.label11.Text = "Nome/Razão Social:"
        Me.label11.WordWrap = False
        '
        'label10
        '
        Me.label10.BackColor = System.Drawing.Color.Silver
        Me.label10.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label10.CanGrow = False
        Me.label10.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label10.LocationFloat = New DevExpress.Utils.PointFloat(1.50621!, 1.121689!)
        Me.label10.Name = "label10"
        Me.label10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label10.SizeF = New System.Drawing.SizeF(665.0793!, 11.92447!)
        Me.label10.StylePriority.UseBackColor = False
        Me.label10.StylePriority.UseBorders = False
        Me.label10.StylePriority.UseFont = False
        Me.label10.StylePriority.UseTextAlignment = False
        Me.label10.Text = "PRESTADOR DE SERVIÇOS"
        Me.label10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.label10.WordWrap = False
        '
        'panel7
        '
        Me.panel7.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel7.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.richText4, Me.label53})
        Me.panel7.LocationFloat = New DevExpress.Utils.PointFloat(67.53365!, 403.6979!)
        Me.panel7.Name = "panel7"
        Me.panel7.SizeF = New System.Drawing.SizeF(667.8697!, 201.2893!)
        Me.panel7.StylePriority.UseBorders = False
        '
        'richText4
        '
        Me.richText4.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.richText4.CanGrow = False
        Me.richText4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.75!)
        Me.richText4.LocationFloat = New DevExpress.Utils.PointFloat(2.693321!, 19.5437!)
        Me.richText4.Name = "richText4"
        Me.richText4.SerializableRtfString = resources.GetString("richText4.SerializableRtfString")
        Me.richText4.SizeF = New System.Drawing.SizeF(661.9015!, 179.8282!)
        Me.richText4.StylePriority.UseBorders = False
        Me.richText4.StylePriority.UseFont = False
        '
        'label53
        '
        Me.label53.BackColor = System.Drawing.Color.Silver
        Me.label53.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label53.CanGrow = False
        Me.label53.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label53.LocationFloat = New DevExpress.Utils.PointFloat(1.42311!, 1.202729!)
        Me.label53.Name = "label53"
        Me.label53.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label53.SizeF = New System.Drawing.SizeF(665.2784!, 13.56648!)
        Me.label53.StylePriority.UseBackColor = False
        Me.label53.StylePriority.UseBorders = False
        Me.label53.StylePriority.UseFont = False
        Me.label53.StylePriority.UseTextAlignment = False
        Me.label53.Text = "DISCRIMINAÇÃO DOS SERVIÇOS"
        Me.label53.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.label53.WordWrap = False
        '
        'panel19
        '
        Me.panel19.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel19.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.richText3})
        Me.panel19.LocationFloat = New DevExpress.Utils.PointFloat(67.53703!, 717.2587!)
        Me.panel19.Name = "panel19"
        Me.panel19.SizeF = New System.Drawing.SizeF(667.8696!, 17.20856!)
        Me.panel19.StylePriority.UseBorders = False
        '
        'richText3
        '
        Me.richText3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.richText3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.75!)
        Me.richText3.LocationFloat = New DevExpress.Utils.PointFloat(1.163383!, 0!)
        Me.richText3.Name = "richText3"
        Me.richText3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.richText3.SerializableRtfString = resources.GetString("richText3.SerializableRtfString")
        Me.richText3.SizeF = New System.Drawing.SizeF(665.4537!, 15.35846!)
        Me.richText3.StylePriority.UseBorders = False
        Me.richText3.StylePriority.UseFont = False
        '
        'panel6
        '
        Me.panel6.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel6.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label50, Me.label51, Me.label24, Me.label25, Me.label26, Me.label27, Me.label28, Me.label29, Me.richText2, Me.label30, Me.label31, Me.label32, Me.label33, Me.label34, Me.label35, Me.label36, Me.label48})
        Me.panel6.LocationFloat = New DevExpress.Utils.PointFloat(67.53403!, 296.5463!)
        Me.panel6.Name = "panel6"
        Me.panel6.SizeF = New System.Drawing.SizeF(667.8694!, 107.1516!)
        Me.panel6.StylePriority.UseBorders = False
        '
        'label50
        '
        Me.label50.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label50.CanGrow = False
        Me.label50.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label50.LocationFloat = New DevExpress.Utils.PointFloat(277.026!, 85.09622!)
        Me.label50.Name = "label50"
        Me.label50.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label50.SizeF = New System.Drawing.SizeF(33.0491!, 12.61481!)
        Me.label50.StylePriority.UseBorders = False
        Me.label50.StylePriority.UseFont = False
        Me.label50.Text = "E-mail:"
        Me.label50.WordWrap = False
        '
        'label51
        '
        Me.label51.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label51.CanGrow = False
        Me.label51.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ClienteEmailDadosGerais]")})
        Me.label51.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label51.LocationFloat = New DevExpress.Utils.PointFloat(310.0751!, 85.09622!)
        Me.label51.Name = "label51"
        Me.label51.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label51.SizeF = New System.Drawing.SizeF(198.2684!, 12.61483!)
        Me.label51.StylePriority.UseBorders = False
        Me.label51.StylePriority.UseFont = False
        Me.label51.Text = "label15"
        Me.label51.WordWrap = False
        '
        'label24
        '
        Me.label24.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label24.CanGrow = False
        Me.label24.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label24.LocationFloat = New DevExpress.Utils.PointFloat(514.7362!, 85.09622!)
        Me.label24.Name = "label24"
        Me.label24.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label24.SizeF = New System.Drawing.SizeF(44.46643!, 12.61481!)
        Me.label24.StylePriority.UseBorders = False
        Me.label24.StylePriority.UseFont = False
        Me.label24.Text = "Telefone:"
        Me.label24.WordWrap = False
        '
        'label25
        '
        Me.label25.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label25.CanGrow = False
        Me.label25.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.NotaTelefone]")})
        Me.label25.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label25.LocationFloat = New DevExpress.Utils.PointFloat(559.2541!, 85.09622!)
        Me.label25.Name = "label25"
        Me.label25.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label25.SizeF = New System.Drawing.SizeF(102.0459!, 12.61481!)
        Me.label25.StylePriority.UseBorders = False
        Me.label25.StylePriority.UseFont = False
        Me.label25.Text = "label15"
        Me.label25.WordWrap = False
        '
        'label26
        '
        Me.label26.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label26.CanGrow = False
        Me.label26.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label26.LocationFloat = New DevExpress.Utils.PointFloat(199.9224!, 85.09622!)
        Me.label26.Name = "label26"
        Me.label26.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label26.SizeF = New System.Drawing.SizeF(20.45056!, 12.61485!)
        Me.label26.StylePriority.UseBorders = False
        Me.label26.StylePriority.UseFont = False
        Me.label26.Text = "UF:"
        Me.label26.WordWrap = False
        '
        'label27
        '
        Me.label27.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label27.CanGrow = False
        Me.label27.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.NotaEstado]")})
        Me.label27.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label27.LocationFloat = New DevExpress.Utils.PointFloat(220.3731!, 85.09622!)
        Me.label27.Name = "label27"
        Me.label27.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label27.SizeF = New System.Drawing.SizeF(39.96217!, 12.61483!)
        Me.label27.StylePriority.UseBorders = False
        Me.label27.StylePriority.UseFont = False
        Me.label27.Text = "label15"
        Me.label27.WordWrap = False
        '
        'label28
        '
        Me.label28.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label28.CanGrow = False
        Me.label28.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label28.LocationFloat = New DevExpress.Utils.PointFloat(278.9944!, 42.15818!)
        Me.label28.Name = "label28"
        Me.label28.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label28.SizeF = New System.Drawing.SizeF(82.2616!, 12.61484!)
        Me.label28.StylePriority.UseBorders = False
        Me.label28.StylePriority.UseFont = False
        Me.label28.Text = "Inscrição Municipal:"
        Me.label28.WordWrap = False
        '
        'label29
        '
        Me.label29.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label29.CanGrow = False
        Me.label29.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ClienteInscricaoMunicipal]")})
        Me.label29.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label29.LocationFloat = New DevExpress.Utils.PointFloat(362.8307!, 42.15809!)
        Me.label29.Name = "label29"
        Me.label29.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label29.SizeF = New System.Drawing.SizeF(168.75!, 12.61484!)
        Me.label29.StylePriority.UseBorders = False
        Me.label29.StylePriority.UseFont = False
        Me.label29.Text = "label15"
        Me.label29.WordWrap = False
        '
        'richText2
        '
        Me.richText2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.richText2.CanGrow = False
        Me.richText2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.75!)
        Me.richText2.LocationFloat = New DevExpress.Utils.PointFloat(52.48566!, 64.14795!)
        Me.richText2.Name = "richText2"
        Me.richText2.SerializableRtfString = resources.GetString("richText2.SerializableRtfString")
        Me.richText2.SizeF = New System.Drawing.SizeF(604.7681!, 12.6148!)
        Me.richText2.StylePriority.UseBorders = False
        '
        'label30
        '
        Me.label30.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label30.CanGrow = False
        Me.label30.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.NotaCidade]")})
        Me.label30.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label30.LocationFloat = New DevExpress.Utils.PointFloat(52.02534!, 85.09622!)
        Me.label30.Name = "label30"
        Me.label30.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label30.SizeF = New System.Drawing.SizeF(144.1288!, 12.61483!)
        Me.label30.StylePriority.UseBorders = False
        Me.label30.StylePriority.UseFont = False
        Me.label30.Text = "label15"
        Me.label30.WordWrap = False
        '
        'label31
        '
        Me.label31.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label31.CanGrow = False
        Me.label31.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.NotaCGCCPF]")})
        Me.label31.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label31.LocationFloat = New DevExpress.Utils.PointFloat(53.60014!, 42.15809!)
        Me.label31.Name = "label31"
        Me.label31.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label31.SizeF = New System.Drawing.SizeF(168.75!, 12.61484!)
        Me.label31.StylePriority.UseBorders = False
        Me.label31.StylePriority.UseFont = False
        Me.label31.Text = "label15"
        Me.label31.WordWrap = False
        '
        'label32
        '
        Me.label32.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label32.CanGrow = False
        Me.label32.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ClienteRazao]")})
        Me.label32.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label32.LocationFloat = New DevExpress.Utils.PointFloat(91.79465!, 22.56949!)
        Me.label32.Name = "label32"
        Me.label32.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label32.SizeF = New System.Drawing.SizeF(535.5625!, 12.61484!)
        Me.label32.StylePriority.UseBorders = False
        Me.label32.StylePriority.UseFont = False
        Me.label32.Text = "label15"
        Me.label32.WordWrap = False
        '
        'label33
        '
        Me.label33.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label33.CanGrow = False
        Me.label33.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label33.LocationFloat = New DevExpress.Utils.PointFloat(6.377922!, 85.09622!)
        Me.label33.Name = "label33"
        Me.label33.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label33.SizeF = New System.Drawing.SizeF(45.64742!, 12.61482!)
        Me.label33.StylePriority.UseBorders = False
        Me.label33.StylePriority.UseFont = False
        Me.label33.Text = "Município:"
        Me.label33.WordWrap = False
        '
        'label34
        '
        Me.label34.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label34.CanGrow = False
        Me.label34.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label34.LocationFloat = New DevExpress.Utils.PointFloat(6.377922!, 64.14795!)
        Me.label34.Name = "label34"
        Me.label34.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label34.SizeF = New System.Drawing.SizeF(45.64741!, 12.61484!)
        Me.label34.StylePriority.UseBorders = False
        Me.label34.StylePriority.UseFont = False
        Me.label34.Text = "Endereço:"
        Me.label34.WordWrap = False
        '
        'label35
        '
        Me.label35.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label35.CanGrow = False
        Me.label35.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label35.LocationFloat = New DevExpress.Utils.PointFloat(6.377922!, 42.15818!)
        Me.label35.Name = "label35"
        Me.label35.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label35.SizeF = New System.Drawing.SizeF(47.22221!, 12.61484!)
        Me.label35.StylePriority.UseBorders = False
        Me.label35.StylePriority.UseFont = False
        Me.label35.Text = "CPF/CNPJ:"
        Me.label35.WordWrap = False
        '
        'label36
        '
        Me.label36.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label36.CanGrow = False
        Me.label36.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.4!)
        Me.label36.LocationFloat = New DevExpress.Utils.PointFloat(6.377922!, 22.56948!)
        Me.label36.Name = "label36"
        Me.label36.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label36.SizeF = New System.Drawing.SizeF(85.41666!, 12.61485!)
        Me.label36.StylePriority.UseBorders = False
        Me.label36.StylePriority.UseFont = False
        Me.label36.Text = "Nome/Razão Social:"
        Me.label36.WordWrap = False
        '
        'label48
        '
        Me.label48.BackColor = System.Drawing.Color.Silver
        Me.label48.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label48.CanGrow = False
        Me.label48.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label48.LocationFloat = New DevExpress.Utils.PointFloat(1.262064!, 1.38891!)
        Me.label48.Name = "label48"
        Me.label48.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label48.SizeF = New System.Drawing.SizeF(665.2795!, 13.56693!)
        Me.label48.StylePriority.UseBackColor = False
        Me.label48.StylePriority.UseBorders = False
        Me.label48.StylePriority.UseFont = False
        Me.label48.StylePriority.UseTextAlignment = False
        Me.label48.Text = "TOMADOS DE SERVIÇOS"
        Me.label48.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.label48.WordWrap = False
        '
        'panel12
        '
        Me.panel12.BackColor = System.Drawing.Color.Transparent
        Me.panel12.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel12.BorderWidth = 1.0!
        Me.panel12.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel4, Me.XrLabel3, Me.label37, Me.XrLabel40, Me.XrLabel35, Me.XrLabel38, Me.XrLabel36, Me.XrLabel39, Me.XrLabel37, Me.label49})
        Me.panel12.LocationFloat = New DevExpress.Utils.PointFloat(67.5338!, 604.9872!)
        Me.panel12.Name = "panel12"
        Me.panel12.SizeF = New System.Drawing.SizeF(667.8696!, 35.38904!)
        Me.panel12.StylePriority.UseBackColor = False
        Me.panel12.StylePriority.UseBorders = False
        Me.panel12.StylePriority.UseBorderWidth = False
        '
        'XrLabel4
        '
        Me.XrLabel4.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ItemListaServico]")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(1.332748!, 16.89636!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(65.3361!, 15.62488!)
        Me.XrLabel4.StylePriority.UseBorderColor = False
        Me.XrLabel4.StylePriority.UseFont = False
        '
        'XrLabel3
        '
        Me.XrLabel3.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ItemListaServicoDescricao]")})
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(66.66885!, 16.89642!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(301.9378!, 15.62488!)
        Me.XrLabel3.StylePriority.UseBorderColor = False
        Me.XrLabel3.StylePriority.UseFont = False
        '
        'label37
        '
        Me.label37.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label37.CanGrow = False
        Me.label37.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label37.LocationFloat = New DevExpress.Utils.PointFloat(66.6688!, 1.271309!)
        Me.label37.Multiline = True
        Me.label37.Name = "label37"
        Me.label37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label37.SizeF = New System.Drawing.SizeF(301.9378!, 15.6251!)
        Me.label37.StylePriority.UseBorders = False
        Me.label37.StylePriority.UseFont = False
        Me.label37.Text = "Descrição"
        '
        'XrLabel40
        '
        Me.XrLabel40.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel40.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel40.CanGrow = False
        Me.XrLabel40.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel40.LocationFloat = New DevExpress.Utils.PointFloat(368.6066!, 1.271358!)
        Me.XrLabel40.Name = "XrLabel40"
        Me.XrLabel40.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel40.SizeF = New System.Drawing.SizeF(105.2084!, 15.625!)
        Me.XrLabel40.StylePriority.UseBorderColor = False
        Me.XrLabel40.StylePriority.UseBorders = False
        Me.XrLabel40.StylePriority.UseFont = False
        Me.XrLabel40.Text = "Quantidade"
        '
        'XrLabel35
        '
        Me.XrLabel35.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel35.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.XrLabel35.LocationFloat = New DevExpress.Utils.PointFloat(368.6069!, 16.89636!)
        Me.XrLabel35.Name = "XrLabel35"
        Me.XrLabel35.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel35.SizeF = New System.Drawing.SizeF(105.2083!, 15.625!)
        Me.XrLabel35.StylePriority.UseBorderColor = False
        Me.XrLabel35.StylePriority.UseFont = False
        Me.XrLabel35.StylePriority.UseTextAlignment = False
        Me.XrLabel35.Text = "1"
        Me.XrLabel35.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel38
        '
        Me.XrLabel38.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel38.CanGrow = False
        Me.XrLabel38.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel38.LocationFloat = New DevExpress.Utils.PointFloat(575.8989!, 1.271358!)
        Me.XrLabel38.Name = "XrLabel38"
        Me.XrLabel38.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel38.SizeF = New System.Drawing.SizeF(89.58331!, 15.625!)
        Me.XrLabel38.StylePriority.UseBorderColor = False
        Me.XrLabel38.StylePriority.UseFont = False
        Me.XrLabel38.Text = "Valor Total"
        '
        'XrLabel36
        '
        Me.XrLabel36.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel36.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorTotalNota]")})
        Me.XrLabel36.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.XrLabel36.LocationFloat = New DevExpress.Utils.PointFloat(473.8155!, 16.89636!)
        Me.XrLabel36.Name = "XrLabel36"
        Me.XrLabel36.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel36.SizeF = New System.Drawing.SizeF(102.0834!, 15.625!)
        Me.XrLabel36.StylePriority.UseBorderColor = False
        Me.XrLabel36.StylePriority.UseFont = False
        Me.XrLabel36.StylePriority.UseTextAlignment = False
        Me.XrLabel36.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel36.TextFormatString = "{0:n2}"
        '
        'XrLabel39
        '
        Me.XrLabel39.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel39.CanGrow = False
        Me.XrLabel39.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel39.LocationFloat = New DevExpress.Utils.PointFloat(473.8152!, 1.271358!)
        Me.XrLabel39.Name = "XrLabel39"
        Me.XrLabel39.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel39.SizeF = New System.Drawing.SizeF(102.0834!, 15.625!)
        Me.XrLabel39.StylePriority.UseBorderColor = False
        Me.XrLabel39.StylePriority.UseFont = False
        Me.XrLabel39.Text = "Valor Unitário"
        '
        'XrLabel37
        '
        Me.XrLabel37.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorTotalNota]")})
        Me.XrLabel37.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(575.8992!, 16.89636!)
        Me.XrLabel37.Name = "XrLabel37"
        Me.XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel37.SizeF = New System.Drawing.SizeF(89.58331!, 15.625!)
        Me.XrLabel37.StylePriority.UseBorderColor = False
        Me.XrLabel37.StylePriority.UseFont = False
        Me.XrLabel37.StylePriority.UseTextAlignment = False
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel37.TextFormatString = "{0:n2}"
        '
        'label49
        '
        Me.label49.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label49.CanGrow = False
        Me.label49.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label49.LocationFloat = New DevExpress.Utils.PointFloat(1.132629!, 1.271309!)
        Me.label49.Multiline = True
        Me.label49.Name = "label49"
        Me.label49.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label49.SizeF = New System.Drawing.SizeF(65.53617!, 15.62514!)
        Me.label49.StylePriority.UseBorders = False
        Me.label49.StylePriority.UseFont = False
        Me.label49.Text = "Tipo"
        '
        'panel21
        '
        Me.panel21.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel21.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.panel30, Me.panel27, Me.panel26, Me.panel25, Me.panel14, Me.panel28, Me.label40})
        Me.panel21.LocationFloat = New DevExpress.Utils.PointFloat(67.56525!, 667.1484!)
        Me.panel21.Name = "panel21"
        Me.panel21.SizeF = New System.Drawing.SizeF(667.8382!, 50.11029!)
        Me.panel21.StylePriority.UseBorders = False
        '
        'panel30
        '
        Me.panel30.BorderColor = System.Drawing.Color.Transparent
        Me.panel30.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel30.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label89, Me.label90})
        Me.panel30.LocationFloat = New DevExpress.Utils.PointFloat(559.2196!, 14.76931!)
        Me.panel30.Name = "panel30"
        Me.panel30.SizeF = New System.Drawing.SizeF(107.4473!, 34.24452!)
        Me.panel30.StylePriority.UseBorderColor = False
        Me.panel30.StylePriority.UseBorders = False
        '
        'label89
        '
        Me.label89.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label89.CanGrow = False
        Me.label89.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota].[ValorOutrasRetencoes]")})
        Me.label89.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label89.LocationFloat = New DevExpress.Utils.PointFloat(3.455933!, 15.914!)
        Me.label89.Name = "label89"
        Me.label89.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label89.SizeF = New System.Drawing.SizeF(101.8846!, 14.51654!)
        Me.label89.StylePriority.UseBorders = False
        Me.label89.StylePriority.UseFont = False
        Me.label89.StylePriority.UseTextAlignment = False
        Me.label89.Text = "PIS (0,0000%)"
        Me.label89.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label89.TextFormatString = "{0:c2}"
        Me.label89.WordWrap = False
        '
        'label90
        '
        Me.label90.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label90.CanGrow = False
        Me.label90.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label90.LocationFloat = New DevExpress.Utils.PointFloat(3.455933!, 2.78363!)
        Me.label90.Name = "label90"
        Me.label90.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label90.SizeF = New System.Drawing.SizeF(101.8846!, 13.13037!)
        Me.label90.StylePriority.UseBorders = False
        Me.label90.StylePriority.UseFont = False
        Me.label90.StylePriority.UseTextAlignment = False
        Me.label90.Text = "OUTRAS (0,0000%)"
        Me.label90.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label90.WordWrap = False
        '
        'panel27
        '
        Me.panel27.BorderColor = System.Drawing.Color.Transparent
        Me.panel27.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel27.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label66, Me.label67})
        Me.panel27.LocationFloat = New DevExpress.Utils.PointFloat(351.0757!, 14.76921!)
        Me.panel27.Name = "panel27"
        Me.panel27.SizeF = New System.Drawing.SizeF(107.4975!, 34.24466!)
        Me.panel27.StylePriority.UseBorderColor = False
        Me.panel27.StylePriority.UseBorders = False
        '
        'label66
        '
        Me.label66.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label66.CanGrow = False
        Me.label66.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorIRPF]")})
        Me.label66.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label66.LocationFloat = New DevExpress.Utils.PointFloat(3.675181!, 15.91408!)
        Me.label66.Name = "label66"
        Me.label66.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label66.SizeF = New System.Drawing.SizeF(99.94281!, 14.51656!)
        Me.label66.StylePriority.UseBorders = False
        Me.label66.StylePriority.UseFont = False
        Me.label66.StylePriority.UseTextAlignment = False
        Me.label66.Text = "PIS (0,0000%)"
        Me.label66.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label66.TextFormatString = "{0:c2}"
        Me.label66.WordWrap = False
        '
        'label67
        '
        Me.label67.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label67.CanGrow = False
        Me.label67.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label67.LocationFloat = New DevExpress.Utils.PointFloat(3.675181!, 2.783636!)
        Me.label67.Name = "label67"
        Me.label67.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label67.SizeF = New System.Drawing.SizeF(99.94281!, 13.13049!)
        Me.label67.StylePriority.UseBorders = False
        Me.label67.StylePriority.UseFont = False
        Me.label67.StylePriority.UseTextAlignment = False
        Me.label67.Text = "IRRF(0,0000%)"
        Me.label67.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label67.WordWrap = False
        '
        'panel26
        '
        Me.panel26.BorderColor = System.Drawing.Color.Transparent
        Me.panel26.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel26.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label62, Me.label65})
        Me.panel26.LocationFloat = New DevExpress.Utils.PointFloat(234.6023!, 14.76926!)
        Me.panel26.Name = "panel26"
        Me.panel26.SizeF = New System.Drawing.SizeF(116.4733!, 34.24461!)
        Me.panel26.StylePriority.UseBorderColor = False
        Me.panel26.StylePriority.UseBorders = False
        '
        'label62
        '
        Me.label62.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label62.CanGrow = False
        Me.label62.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorINSS]")})
        Me.label62.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label62.LocationFloat = New DevExpress.Utils.PointFloat(3.675085!, 15.91403!)
        Me.label62.Name = "label62"
        Me.label62.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label62.SizeF = New System.Drawing.SizeF(108.3819!, 14.51656!)
        Me.label62.StylePriority.UseBorders = False
        Me.label62.StylePriority.UseFont = False
        Me.label62.StylePriority.UseTextAlignment = False
        Me.label62.Text = "PIS (0,0000%)"
        Me.label62.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label62.TextFormatString = "{0:c2}"
        Me.label62.WordWrap = False
        '
        'label65
        '
        Me.label65.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label65.CanGrow = False
        Me.label65.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label65.LocationFloat = New DevExpress.Utils.PointFloat(3.675085!, 2.78354!)
        Me.label65.Name = "label65"
        Me.label65.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label65.SizeF = New System.Drawing.SizeF(108.3819!, 13.13049!)
        Me.label65.StylePriority.UseBorders = False
        Me.label65.StylePriority.UseFont = False
        Me.label65.StylePriority.UseTextAlignment = False
        Me.label65.Text = "INSS (0,0000%)"
        Me.label65.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label65.WordWrap = False
        '
        'panel25
        '
        Me.panel25.BorderColor = System.Drawing.Color.Transparent
        Me.panel25.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel25.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label58, Me.label60})
        Me.panel25.LocationFloat = New DevExpress.Utils.PointFloat(106.9278!, 14.76926!)
        Me.panel25.Name = "panel25"
        Me.panel25.SizeF = New System.Drawing.SizeF(127.6745!, 34.24461!)
        Me.panel25.StylePriority.UseBorderColor = False
        Me.panel25.StylePriority.UseBorders = False
        '
        'label58
        '
        Me.label58.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label58.CanGrow = False
        Me.label58.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorCOFINS]")})
        Me.label58.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label58.LocationFloat = New DevExpress.Utils.PointFloat(3.675145!, 15.91408!)
        Me.label58.Name = "label58"
        Me.label58.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label58.SizeF = New System.Drawing.SizeF(117.3775!, 14.51652!)
        Me.label58.StylePriority.UseBorders = False
        Me.label58.StylePriority.UseFont = False
        Me.label58.StylePriority.UseTextAlignment = False
        Me.label58.Text = "PIS (0,0000%)"
        Me.label58.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label58.TextFormatString = "{0:c2}"
        Me.label58.WordWrap = False
        '
        'label60
        '
        Me.label60.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label60.CanGrow = False
        Me.label60.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label60.LocationFloat = New DevExpress.Utils.PointFloat(3.675145!, 2.783684!)
        Me.label60.Name = "label60"
        Me.label60.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label60.SizeF = New System.Drawing.SizeF(117.3775!, 13.13034!)
        Me.label60.StylePriority.UseBorders = False
        Me.label60.StylePriority.UseFont = False
        Me.label60.StylePriority.UseTextAlignment = False
        Me.label60.Text = "COFINS (0,0000%)"
        Me.label60.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label60.WordWrap = False
        '
        'panel14
        '
        Me.panel14.BorderColor = System.Drawing.Color.Transparent
        Me.panel14.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel14.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label57, Me.label46})
        Me.panel14.LocationFloat = New DevExpress.Utils.PointFloat(1.132106!, 14.76926!)
        Me.panel14.Name = "panel14"
        Me.panel14.SizeF = New System.Drawing.SizeF(105.7957!, 34.24461!)
        Me.panel14.StylePriority.UseBorderColor = False
        Me.panel14.StylePriority.UseBorders = False
        '
        'label57
        '
        Me.label57.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label57.CanGrow = False
        Me.label57.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorPIS]")})
        Me.label57.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label57.LocationFloat = New DevExpress.Utils.PointFloat(6.112911!, 16.31489!)
        Me.label57.Name = "label57"
        Me.label57.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label57.SizeF = New System.Drawing.SizeF(89.03897!, 14.51656!)
        Me.label57.StylePriority.UseBorders = False
        Me.label57.StylePriority.UseFont = False
        Me.label57.StylePriority.UseTextAlignment = False
        Me.label57.Text = "PIS (0,0000%)"
        Me.label57.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label57.TextFormatString = "{0:c2}"
        Me.label57.WordWrap = False
        '
        'label46
        '
        Me.label46.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label46.CanGrow = False
        Me.label46.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label46.LocationFloat = New DevExpress.Utils.PointFloat(6.112911!, 3.184449!)
        Me.label46.Name = "label46"
        Me.label46.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label46.SizeF = New System.Drawing.SizeF(89.03894!, 13.13044!)
        Me.label46.StylePriority.UseBorders = False
        Me.label46.StylePriority.UseFont = False
        Me.label46.StylePriority.UseTextAlignment = False
        Me.label46.Text = "PIS (0,0000%)"
        Me.label46.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label46.WordWrap = False
        '
        'panel28
        '
        Me.panel28.BorderColor = System.Drawing.Color.Transparent
        Me.panel28.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel28.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label68, Me.label69})
        Me.panel28.LocationFloat = New DevExpress.Utils.PointFloat(458.5731!, 14.76921!)
        Me.panel28.Name = "panel28"
        Me.panel28.SizeF = New System.Drawing.SizeF(100.5952!, 34.24466!)
        Me.panel28.StylePriority.UseBorderColor = False
        Me.panel28.StylePriority.UseBorders = False
        '
        'label68
        '
        Me.label68.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label68.CanGrow = False
        Me.label68.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorCSLL]")})
        Me.label68.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label68.LocationFloat = New DevExpress.Utils.PointFloat(3.675181!, 16.31494!)
        Me.label68.Name = "label68"
        Me.label68.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label68.SizeF = New System.Drawing.SizeF(93.46376!, 14.51652!)
        Me.label68.StylePriority.UseBorders = False
        Me.label68.StylePriority.UseFont = False
        Me.label68.StylePriority.UseTextAlignment = False
        Me.label68.Text = "PIS (0,0000%)"
        Me.label68.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label68.TextFormatString = "{0:c2}"
        Me.label68.WordWrap = False
        '
        'label69
        '
        Me.label69.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label69.CanGrow = False
        Me.label69.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label69.LocationFloat = New DevExpress.Utils.PointFloat(3.675085!, 3.184497!)
        Me.label69.Name = "label69"
        Me.label69.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label69.SizeF = New System.Drawing.SizeF(93.46391!, 13.13044!)
        Me.label69.StylePriority.UseBorders = False
        Me.label69.StylePriority.UseFont = False
        Me.label69.StylePriority.UseTextAlignment = False
        Me.label69.Text = "CSLL (0,0000%)"
        Me.label69.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label69.WordWrap = False
        '
        'label40
        '
        Me.label40.BackColor = System.Drawing.Color.Silver
        Me.label40.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label40.CanGrow = False
        Me.label40.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label40.LocationFloat = New DevExpress.Utils.PointFloat(1.227684!, 1.215272!)
        Me.label40.Name = "label40"
        Me.label40.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label40.SizeF = New System.Drawing.SizeF(665.2288!, 13.55399!)
        Me.label40.StylePriority.UseBackColor = False
        Me.label40.StylePriority.UseBorders = False
        Me.label40.StylePriority.UseFont = False
        Me.label40.StylePriority.UseTextAlignment = False
        Me.label40.Text = "RETENÇÕES DE IMPOSTOS"
        Me.label40.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.label40.WordWrap = False
        '
        'panel1
        '
        Me.panel1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine1, Me.label45, Me.label78, Me.label83, Me.label79, Me.label77, Me.label80, Me.label81, Me.label76, Me.XrLabel1, Me.pictureBox1, Me.label3, Me.label1})
        Me.panel1.LocationFloat = New DevExpress.Utils.PointFloat(67.53374!, 10.0!)
        Me.panel1.Name = "panel1"
        Me.panel1.SizeF = New System.Drawing.SizeF(473.8151!, 155.3496!)
        Me.panel1.StylePriority.UseBorders = False
        '
        'XrLine1
        '
        Me.XrLine1.BorderColor = System.Drawing.Color.Transparent
        Me.XrLine1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 97.34517!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(473.7806!, 15.81427!)
        Me.XrLine1.StylePriority.UseBorderColor = False
        Me.XrLine1.StylePriority.UseBorders = False
        '
        'label45
        '
        Me.label45.BorderColor = System.Drawing.Color.Transparent
        Me.label45.CanGrow = False
        Me.label45.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '',[Nota.DataCompetencia])")})
        Me.label45.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label45.LocationFloat = New DevExpress.Utils.PointFloat(354.7823!, 130.9438!)
        Me.label45.Multiline = True
        Me.label45.Name = "label45"
        Me.label45.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label45.SizeF = New System.Drawing.SizeF(109.0328!, 16.21187!)
        Me.label45.StylePriority.UseBorderColor = False
        Me.label45.StylePriority.UseFont = False
        '
        'label78
        '
        Me.label78.BorderColor = System.Drawing.Color.Transparent
        Me.label78.CanGrow = False
        Me.label78.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', 'Data do RPS')")})
        Me.label78.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label78.LocationFloat = New DevExpress.Utils.PointFloat(248.1249!, 114.8501!)
        Me.label78.Multiline = True
        Me.label78.Name = "label78"
        Me.label78.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label78.SizeF = New System.Drawing.SizeF(106.6574!, 16.09359!)
        Me.label78.StylePriority.UseBorderColor = False
        Me.label78.StylePriority.UseFont = False
        '
        'label83
        '
        Me.label83.BorderColor = System.Drawing.Color.Transparent
        Me.label83.CanGrow = False
        Me.label83.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', [Nota.DataMovimento])" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.label83.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label83.LocationFloat = New DevExpress.Utils.PointFloat(248.1248!, 130.9457!)
        Me.label83.Multiline = True
        Me.label83.Name = "label83"
        Me.label83.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label83.SizeF = New System.Drawing.SizeF(70.30054!, 16.20996!)
        Me.label83.StylePriority.UseBorderColor = False
        Me.label83.StylePriority.UseFont = False
        '
        'label79
        '
        Me.label79.BorderColor = System.Drawing.Color.Transparent
        Me.label79.CanGrow = False
        Me.label79.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', 'Competência')")})
        Me.label79.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label79.LocationFloat = New DevExpress.Utils.PointFloat(354.7823!, 114.8522!)
        Me.label79.Multiline = True
        Me.label79.Name = "label79"
        Me.label79.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label79.SizeF = New System.Drawing.SizeF(109.3105!, 16.09155!)
        Me.label79.StylePriority.UseBorderColor = False
        Me.label79.StylePriority.UseFont = False
        '
        'label77
        '
        Me.label77.BorderColor = System.Drawing.Color.Transparent
        Me.label77.CanGrow = False
        Me.label77.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', 'Série do RPS')")})
        Me.label77.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label77.LocationFloat = New DevExpress.Utils.PointFloat(140.2557!, 114.8521!)
        Me.label77.Multiline = True
        Me.label77.Name = "label77"
        Me.label77.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label77.SizeF = New System.Drawing.SizeF(107.8692!, 16.09167!)
        Me.label77.StylePriority.UseBorderColor = False
        Me.label77.StylePriority.UseFont = False
        '
        'label80
        '
        Me.label80.BorderColor = System.Drawing.Color.Transparent
        Me.label80.CanGrow = False
        Me.label80.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', [Nota.NumeroRPS])")})
        Me.label80.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label80.LocationFloat = New DevExpress.Utils.PointFloat(13.65478!, 130.9438!)
        Me.label80.Multiline = True
        Me.label80.Name = "label80"
        Me.label80.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label80.SizeF = New System.Drawing.SizeF(126.6009!, 16.20995!)
        Me.label80.StylePriority.UseBorderColor = False
        Me.label80.StylePriority.UseFont = False
        '
        'label81
        '
        Me.label81.BorderColor = System.Drawing.Color.Transparent
        Me.label81.CanGrow = False
        Me.label81.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', [Nota.SerieRPS])")})
        Me.label81.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label81.LocationFloat = New DevExpress.Utils.PointFloat(140.2557!, 130.9457!)
        Me.label81.Multiline = True
        Me.label81.Name = "label81"
        Me.label81.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label81.SizeF = New System.Drawing.SizeF(107.8692!, 16.20996!)
        Me.label81.StylePriority.UseBorderColor = False
        Me.label81.StylePriority.UseFont = False
        '
        'label76
        '
        Me.label76.BorderColor = System.Drawing.Color.Transparent
        Me.label76.CanGrow = False
        Me.label76.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', 'Número do RPS')")})
        Me.label76.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label76.LocationFloat = New DevExpress.Utils.PointFloat(13.65478!, 114.8483!)
        Me.label76.Multiline = True
        Me.label76.Name = "label76"
        Me.label76.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label76.SizeF = New System.Drawing.SizeF(126.6009!, 16.09546!)
        Me.label76.StylePriority.UseBorderColor = False
        Me.label76.StylePriority.UseFont = False
        '
        'XrLabel1
        '
        Me.XrLabel1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel1.CanGrow = False
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota].[EmpresaCidade]")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(272.5943!, 24.10223!)
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(192.9579!, 16.66666!)
        Me.XrLabel1.StylePriority.UseBorders = False
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrLabel1.WordWrap = False
        '
        'pictureBox1
        '
        Me.pictureBox1.BorderColor = System.Drawing.Color.Transparent
        Me.pictureBox1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[Configuracao].[LogoPrefeitura]")})
        Me.pictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(5.206039!, 5.442724!)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.SizeF = New System.Drawing.SizeF(84.56273!, 89.28883!)
        Me.pictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        Me.pictureBox1.StylePriority.UseBorderColor = False
        '
        'label3
        '
        Me.label3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label3.CanGrow = False
        Me.label3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', 'RECIBO PROVISÓRIO DE SERVIÇO - RPS', 'NOTA FISCAL D" &
            "E SERVIÇOS ELETRÔNICA - NFS-e')")})
        Me.label3.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.25!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label3.LocationFloat = New DevExpress.Utils.PointFloat(96.82607!, 59.00477!)
        Me.label3.Name = "label3"
        Me.label3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label3.SizeF = New System.Drawing.SizeF(368.7261!, 21.13096!)
        Me.label3.StylePriority.UseBorders = False
        Me.label3.StylePriority.UseFont = False
        Me.label3.StylePriority.UseTextAlignment = False
        Me.label3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.label3.WordWrap = False
        '
        'label1
        '
        Me.label1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label1.CanGrow = False
        Me.label1.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label1.LocationFloat = New DevExpress.Utils.PointFloat(96.82582!, 24.10223!)
        Me.label1.Name = "label1"
        Me.label1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label1.SizeF = New System.Drawing.SizeF(175.7685!, 16.66666!)
        Me.label1.StylePriority.UseBorders = False
        Me.label1.StylePriority.UseFont = False
        Me.label1.StylePriority.UseTextAlignment = False
        Me.label1.Text = "PREFEITURA MUNICIPAL DE "
        Me.label1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.label1.WordWrap = False
        '
        'panel24
        '
        Me.panel24.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel24.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel6, Me.XrLabel2})
        Me.panel24.LocationFloat = New DevExpress.Utils.PointFloat(67.53688!, 858.7858!)
        Me.panel24.Name = "panel24"
        Me.panel24.SizeF = New System.Drawing.SizeF(667.8699!, 50.78168!)
        Me.panel24.StylePriority.UseBorders = False
        '
        'XrLabel6
        '
        Me.XrLabel6.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', '', 'PARA CONSULTAR A NFSE ACESSE:')")})
        Me.XrLabel6.Font = New DevExpress.Drawing.DXFont("Tahoma", 5.0!)
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(132.3301!, 1.5625!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(367.4782!, 10.62146!)
        Me.XrLabel6.StylePriority.UseBorderColor = False
        Me.XrLabel6.StylePriority.UseFont = False
        Me.XrLabel6.StylePriority.UseTextAlignment = False
        Me.XrLabel6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel2
        '
        Me.XrLabel2.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.UrlNFSe]")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Tahoma", 5.25!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(1.132626!, 12.18396!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(665.5657!, 35.98877!)
        Me.XrLabel2.StylePriority.UseBorderColor = False
        Me.XrLabel2.StylePriority.UseBorders = False
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.Text = "XrLabel2"
        '
        'panel23
        '
        Me.panel23.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel23.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.richText7, Me.richText9})
        Me.panel23.LocationFloat = New DevExpress.Utils.PointFloat(67.5368!, 734.4672!)
        Me.panel23.Name = "panel23"
        Me.panel23.SizeF = New System.Drawing.SizeF(667.8696!, 38.41144!)
        Me.panel23.StylePriority.UseBorders = False
        '
        'richText7
        '
        Me.richText7.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.richText7.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.75!)
        Me.richText7.LocationFloat = New DevExpress.Utils.PointFloat(1.132623!, 13.21056!)
        Me.richText7.Name = "richText7"
        Me.richText7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.richText7.SerializableRtfString = resources.GetString("richText7.SerializableRtfString")
        Me.richText7.SizeF = New System.Drawing.SizeF(315.5201!, 15.35846!)
        Me.richText7.StylePriority.UseBorders = False
        Me.richText7.StylePriority.UseFont = False
        '
        'richText9
        '
        Me.richText9.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.richText9.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.75!)
        Me.richText9.LocationFloat = New DevExpress.Utils.PointFloat(316.6528!, 13.21051!)
        Me.richText9.Name = "richText9"
        Me.richText9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.richText9.SerializableRtfString = resources.GetString("richText9.SerializableRtfString")
        Me.richText9.SizeF = New System.Drawing.SizeF(349.8351!, 15.35846!)
        Me.richText9.StylePriority.UseBorders = False
        Me.richText9.StylePriority.UseFont = False
        '
        'panel29
        '
        Me.panel29.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel29.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel14, Me.XrLabel17, Me.XrLabel16, Me.XrLabel13, Me.label41, Me.XrLabel18, Me.XrLabel19, Me.XrLabel5, Me.XrLabel15, Me.label42})
        Me.panel29.LocationFloat = New DevExpress.Utils.PointFloat(67.5338!, 640.3763!)
        Me.panel29.Name = "panel29"
        Me.panel29.SizeF = New System.Drawing.SizeF(667.9037!, 26.77209!)
        Me.panel29.StylePriority.UseBorders = False
        '
        'XrLabel14
        '
        Me.XrLabel14.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel14.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel14.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(234.6338!, 1.116028!)
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(140.5995!, 12.13672!)
        Me.XrLabel14.StylePriority.UseBorderColor = False
        Me.XrLabel14.StylePriority.UseBorders = False
        Me.XrLabel14.StylePriority.UseFont = False
        Me.XrLabel14.StylePriority.UseTextAlignment = False
        Me.XrLabel14.Text = "Alíquota ISS"
        Me.XrLabel14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel17
        '
        Me.XrLabel17.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel17.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorBaseISS]")})
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(102.6251!, 13.25281!)
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(132.0087!, 12.13684!)
        Me.XrLabel17.StylePriority.UseBorderColor = False
        Me.XrLabel17.StylePriority.UseBorders = False
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.StylePriority.UseTextAlignment = False
        Me.XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel17.TextFormatString = "{0:R$ 0.00}"
        '
        'XrLabel16
        '
        Me.XrLabel16.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel16.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel16.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(102.6251!, 1.116028!)
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(132.0087!, 12.13672!)
        Me.XrLabel16.StylePriority.UseBorderColor = False
        Me.XrLabel16.StylePriority.UseBorders = False
        Me.XrLabel16.StylePriority.UseFont = False
        Me.XrLabel16.StylePriority.UseTextAlignment = False
        Me.XrLabel16.Text = "Base de Cálculo"
        Me.XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel13
        '
        Me.XrLabel13.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel13.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel13.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorISS]")})
        Me.XrLabel13.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(375.2333!, 13.2528!)
        Me.XrLabel13.Name = "XrLabel13"
        Me.XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel13.SizeF = New System.Drawing.SizeF(139.5031!, 12.13682!)
        Me.XrLabel13.StylePriority.UseBorderColor = False
        Me.XrLabel13.StylePriority.UseBorders = False
        Me.XrLabel13.StylePriority.UseFont = False
        Me.XrLabel13.StylePriority.UseTextAlignment = False
        Me.XrLabel13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel13.TextFormatString = "{0:R$ 0.00}"
        '
        'label41
        '
        Me.label41.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label41.CanGrow = False
        Me.label41.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label41.LocationFloat = New DevExpress.Utils.PointFloat(514.7365!, 1.11603!)
        Me.label41.Name = "label41"
        Me.label41.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label41.SizeF = New System.Drawing.SizeF(151.6758!, 12.13672!)
        Me.label41.StylePriority.UseBorders = False
        Me.label41.StylePriority.UseFont = False
        Me.label41.StylePriority.UseTextAlignment = False
        Me.label41.Text = "Valor Do ISS Retido:"
        Me.label41.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label41.TextFormatString = "{0:R$ 0.00}"
        Me.label41.WordWrap = False
        '
        'XrLabel18
        '
        Me.XrLabel18.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel18.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel18.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.ValorDeducaoTotal]")})
        Me.XrLabel18.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.XrLabel18.LocationFloat = New DevExpress.Utils.PointFloat(1.26228!, 13.2528!)
        Me.XrLabel18.Name = "XrLabel18"
        Me.XrLabel18.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel18.SizeF = New System.Drawing.SizeF(101.3628!, 12.13682!)
        Me.XrLabel18.StylePriority.UseBorderColor = False
        Me.XrLabel18.StylePriority.UseBorders = False
        Me.XrLabel18.StylePriority.UseFont = False
        Me.XrLabel18.StylePriority.UseTextAlignment = False
        Me.XrLabel18.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel18.TextFormatString = "{0:R$ 0.00}"
        '
        'XrLabel19
        '
        Me.XrLabel19.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel19.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel19.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel19.LocationFloat = New DevExpress.Utils.PointFloat(1.26228!, 1.11603!)
        Me.XrLabel19.Name = "XrLabel19"
        Me.XrLabel19.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel19.SizeF = New System.Drawing.SizeF(101.3628!, 12.13672!)
        Me.XrLabel19.StylePriority.UseBorderColor = False
        Me.XrLabel19.StylePriority.UseBorders = False
        Me.XrLabel19.StylePriority.UseFont = False
        Me.XrLabel19.StylePriority.UseTextAlignment = False
        Me.XrLabel19.Text = "Vl. Total Deduções"
        Me.XrLabel19.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel5
        '
        Me.XrLabel5.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel5.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(375.2333!, 1.11603!)
        Me.XrLabel5.Name = "XrLabel5"
        Me.XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel5.SizeF = New System.Drawing.SizeF(139.5031!, 12.13672!)
        Me.XrLabel5.StylePriority.UseBorderColor = False
        Me.XrLabel5.StylePriority.UseFont = False
        Me.XrLabel5.StylePriority.UseTextAlignment = False
        Me.XrLabel5.Text = "Valor do ISS"
        Me.XrLabel5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel15
        '
        Me.XrLabel15.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel15.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota.PercentualISS]")})
        Me.XrLabel15.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(234.6338!, 13.25293!)
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(140.5995!, 12.13672!)
        Me.XrLabel15.StylePriority.UseBorderColor = False
        Me.XrLabel15.StylePriority.UseBorders = False
        Me.XrLabel15.StylePriority.UseFont = False
        Me.XrLabel15.StylePriority.UseTextAlignment = False
        Me.XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel15.TextFormatString = "{0:0.00%}"
        '
        'label42
        '
        Me.label42.BorderColor = System.Drawing.Color.Transparent
        Me.label42.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label42.CanGrow = False
        Me.label42.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nota].[ValorISSRetido]")})
        Me.label42.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.0!)
        Me.label42.LocationFloat = New DevExpress.Utils.PointFloat(514.7365!, 13.2529!)
        Me.label42.Multiline = True
        Me.label42.Name = "label42"
        Me.label42.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label42.SizeF = New System.Drawing.SizeF(151.6758!, 12.13672!)
        Me.label42.StylePriority.UseBorderColor = False
        Me.label42.StylePriority.UseBorders = False
        Me.label42.StylePriority.UseFont = False
        Me.label42.StylePriority.UseTextAlignment = False
        Me.label42.Text = "label71"
        Me.label42.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label42.TextFormatString = "{0:R$ 0.00}"
        '
        'panel8
        '
        Me.panel8.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.panel8.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.panel4, Me.panel3, Me.panel2})
        Me.panel8.LocationFloat = New DevExpress.Utils.PointFloat(541.3494!, 10.0!)
        Me.panel8.Name = "panel8"
        Me.panel8.SizeF = New System.Drawing.SizeF(194.0883!, 155.3495!)
        Me.panel8.StylePriority.UseBorders = False
        '
        'panel4
        '
        Me.panel4.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.panel4.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel23, Me.label8})
        Me.panel4.LocationFloat = New DevExpress.Utils.PointFloat(1.317505!, 50.59084!)
        Me.panel4.Name = "panel4"
        Me.panel4.SizeF = New System.Drawing.SizeF(192.8858!, 52.93939!)
        Me.panel4.StylePriority.UseBorders = False
        '
        'XrLabel23
        '
        Me.XrLabel23.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel23.CanGrow = False
        Me.XrLabel23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', [Nota.SerieRPS],[Nota.CodigoVerificacao])")})
        Me.XrLabel23.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(1.296997!, 19.63989!)
        Me.XrLabel23.Name = "XrLabel23"
        Me.XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel23.SizeF = New System.Drawing.SizeF(191.4739!, 24.50084!)
        Me.XrLabel23.StylePriority.UseBorders = False
        Me.XrLabel23.StylePriority.UseFont = False
        Me.XrLabel23.StylePriority.UseTextAlignment = False
        Me.XrLabel23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel23.WordWrap = False
        '
        'label8
        '
        Me.label8.BorderColor = System.Drawing.Color.Transparent
        Me.label8.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label8.CanGrow = False
        Me.label8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', 'Serie RPS','Codigo Verificacao')")})
        Me.label8.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label8.LocationFloat = New DevExpress.Utils.PointFloat(1.262512!, 4.247284!)
        Me.label8.Name = "label8"
        Me.label8.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label8.SizeF = New System.Drawing.SizeF(188.1989!, 15.39259!)
        Me.label8.StylePriority.UseBorderColor = False
        Me.label8.StylePriority.UseBorders = False
        Me.label8.StylePriority.UseFont = False
        Me.label8.StylePriority.UseTextAlignment = False
        Me.label8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label8.WordWrap = False
        '
        'panel3
        '
        Me.panel3.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.panel3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label6, Me.label7})
        Me.panel3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 104.6926!)
        Me.panel3.Name = "panel3"
        Me.panel3.SizeF = New System.Drawing.SizeF(194.0884!, 50.65697!)
        Me.panel3.StylePriority.UseBorders = False
        '
        'label6
        '
        Me.label6.BorderColor = System.Drawing.Color.Transparent
        Me.label6.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label6.CanGrow = False
        Me.label6.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label6.LocationFloat = New DevExpress.Utils.PointFloat(0.07580566!, 1.953125!)
        Me.label6.Name = "label6"
        Me.label6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label6.SizeF = New System.Drawing.SizeF(192.7103!, 16.08203!)
        Me.label6.StylePriority.UseBorderColor = False
        Me.label6.StylePriority.UseBorders = False
        Me.label6.StylePriority.UseFont = False
        Me.label6.StylePriority.UseTextAlignment = False
        Me.label6.Text = "Data e Hora de Emissão"
        Me.label6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label6.WordWrap = False
        '
        'label7
        '
        Me.label7.BorderColor = System.Drawing.Color.Transparent
        Me.label7.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label7.CanGrow = False
        Me.label7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', [Nota.DataMovimento], [Nota.DataEmissaoNFSe])")})
        Me.label7.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.label7.LocationFloat = New DevExpress.Utils.PointFloat(1.178171!, 21.23163!)
        Me.label7.Name = "label7"
        Me.label7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label7.SizeF = New System.Drawing.SizeF(192.9102!, 19.91338!)
        Me.label7.StylePriority.UseBorderColor = False
        Me.label7.StylePriority.UseBorders = False
        Me.label7.StylePriority.UseFont = False
        Me.label7.StylePriority.UseTextAlignment = False
        Me.label7.Text = "label5"
        Me.label7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label7.TextFormatString = "{0:dd/MM/yyyy HH:mm:ss}"
        Me.label7.WordWrap = False
        '
        'panel2
        '
        Me.panel2.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.panel2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label5, Me.label4})
        Me.panel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 9.536743E-07!)
        Me.panel2.Name = "panel2"
        Me.panel2.SizeF = New System.Drawing.SizeF(194.0883!, 49.89517!)
        Me.panel2.StylePriority.UseBorders = False
        '
        'label5
        '
        Me.label5.BorderColor = System.Drawing.Color.Transparent
        Me.label5.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label5.CanGrow = False
        Me.label5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', [Nota.NumeroRPS], [Nota.NumeroNFSe])")})
        Me.label5.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.label5.LocationFloat = New DevExpress.Utils.PointFloat(1.317542!, 19.54295!)
        Me.label5.Name = "label5"
        Me.label5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label5.SizeF = New System.Drawing.SizeF(192.7708!, 24.60128!)
        Me.label5.StylePriority.UseBorderColor = False
        Me.label5.StylePriority.UseBorders = False
        Me.label5.StylePriority.UseFont = False
        Me.label5.StylePriority.UseTextAlignment = False
        Me.label5.Text = "label5"
        Me.label5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label5.WordWrap = False
        '
        'label4
        '
        Me.label4.BorderColor = System.Drawing.Color.Transparent
        Me.label4.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.label4.CanGrow = False
        Me.label4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([Nota.NumeroNFSe] == '', 'Número do RPS', 'Número da NFSE')")})
        Me.label4.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label4.LocationFloat = New DevExpress.Utils.PointFloat(1.181006!, 1.96851!)
        Me.label4.Name = "label4"
        Me.label4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label4.SizeF = New System.Drawing.SizeF(192.9073!, 15.73585!)
        Me.label4.StylePriority.UseBorderColor = False
        Me.label4.StylePriority.UseBorders = False
        Me.label4.StylePriority.UseFont = False
        Me.label4.StylePriority.UseTextAlignment = False
        Me.label4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.label4.WordWrap = False
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 4.0!
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.TopMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 21.0!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.BottomMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'ReportHeader
        '
        Me.ReportHeader.Expanded = False
        Me.ReportHeader.HeightF = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'NfseWSService1
        '
        Me.NfseWSService1.Credentials = Nothing
        Me.NfseWSService1.Url = "https://bhisshomologa.pbh.gov.br/bhiss-ws/nfse"
        Me.NfseWSService1.UseDefaultCredentials = False
        '
        'NfseService1
        '
        Me.NfseService1.Credentials = Nothing
        Me.NfseService1.Url = "http://189.56.68.34:8080/ws_araras/nfseservice.svc"
        Me.NfseService1.UseDefaultCredentials = False
        '
        'objectDataSource1
        '
        Me.objectDataSource1.DataSource = GetType(ServiceNFSe.Models.NotaEspelhoView)
        Me.objectDataSource1.Name = "objectDataSource1"
        '
        'ObjectDataSource2
        '
        Me.ObjectDataSource2.DataSource = GetType(ServiceNFSe.DadosNotaFiscal)
        Me.ObjectDataSource2.Name = "ObjectDataSource2"
        '
        'LayoutPadraoNFSeDevExpress
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail, Me.TopMargin, Me.BottomMargin, Me.ReportHeader})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.objectDataSource1, Me.ObjectDataSource2})
        Me.DataSource = Me.objectDataSource1
        Me.Margins = New DevExpress.Drawing.DXMargins(12.0!, 19.0!, 4.0!, 21.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Version = "23.1"
        CType(Me.richText1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.richText4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.richText3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.richText2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.richText7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.richText9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.objectDataSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ObjectDataSource2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
