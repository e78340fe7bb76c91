<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ElementTable
    Inherits System.Windows.Forms.UserControl

    'Control は dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl096 = New System.Windows.Forms.Label
        Me.lbl064 = New System.Windows.Forms.Label
        Me.lbl111 = New System.Windows.Forms.Label
        Me.lbl079 = New System.Windows.Forms.Label
        Me.lbl047 = New System.Windows.Forms.Label
        Me.lbl029 = New System.Windows.Forms.Label
        Me.lbl103 = New System.Windows.Forms.Label
        Me.lbl102 = New System.Windows.Forms.Label
        Me.lbl101 = New System.Windows.Forms.Label
        Me.lbl100 = New System.Windows.Forms.Label
        Me.lbl099 = New System.Windows.Forms.Label
        Me.lbl098 = New System.Windows.Forms.Label
        Me.lbl097 = New System.Windows.Forms.Label
        Me.lbl095 = New System.Windows.Forms.Label
        Me.lbl094 = New System.Windows.Forms.Label
        Me.lbl093 = New System.Windows.Forms.Label
        Me.lbl092 = New System.Windows.Forms.Label
        Me.lbl091 = New System.Windows.Forms.Label
        Me.lbl090 = New System.Windows.Forms.Label
        Me.lbl089 = New System.Windows.Forms.Label
        Me.lblActinoid = New System.Windows.Forms.Label
        Me.lbl071 = New System.Windows.Forms.Label
        Me.lbl070 = New System.Windows.Forms.Label
        Me.lbl069 = New System.Windows.Forms.Label
        Me.lbl068 = New System.Windows.Forms.Label
        Me.lbl067 = New System.Windows.Forms.Label
        Me.lbl066 = New System.Windows.Forms.Label
        Me.lbl065 = New System.Windows.Forms.Label
        Me.lbl063 = New System.Windows.Forms.Label
        Me.lbl062 = New System.Windows.Forms.Label
        Me.lbl061 = New System.Windows.Forms.Label
        Me.lbl060 = New System.Windows.Forms.Label
        Me.lbl059 = New System.Windows.Forms.Label
        Me.lbl058 = New System.Windows.Forms.Label
        Me.lbl057 = New System.Windows.Forms.Label
        Me.lblLantanoid = New System.Windows.Forms.Label
        Me.lbl110 = New System.Windows.Forms.Label
        Me.lbl109 = New System.Windows.Forms.Label
        Me.lbl108 = New System.Windows.Forms.Label
        Me.lbl107 = New System.Windows.Forms.Label
        Me.lbl106 = New System.Windows.Forms.Label
        Me.lbl105 = New System.Windows.Forms.Label
        Me.lbl104 = New System.Windows.Forms.Label
        Me.lblAc = New System.Windows.Forms.Label
        Me.lbl088 = New System.Windows.Forms.Label
        Me.lbl087 = New System.Windows.Forms.Label
        Me.lbl086 = New System.Windows.Forms.Label
        Me.lbl085 = New System.Windows.Forms.Label
        Me.lbl084 = New System.Windows.Forms.Label
        Me.lbl083 = New System.Windows.Forms.Label
        Me.lbl082 = New System.Windows.Forms.Label
        Me.lbl081 = New System.Windows.Forms.Label
        Me.lbl080 = New System.Windows.Forms.Label
        Me.lbl078 = New System.Windows.Forms.Label
        Me.lbl077 = New System.Windows.Forms.Label
        Me.lbl076 = New System.Windows.Forms.Label
        Me.lbl075 = New System.Windows.Forms.Label
        Me.lbl074 = New System.Windows.Forms.Label
        Me.lbl073 = New System.Windows.Forms.Label
        Me.lbl072 = New System.Windows.Forms.Label
        Me.lblLa = New System.Windows.Forms.Label
        Me.lbl056 = New System.Windows.Forms.Label
        Me.lbl055 = New System.Windows.Forms.Label
        Me.lbl054 = New System.Windows.Forms.Label
        Me.lbl053 = New System.Windows.Forms.Label
        Me.lbl052 = New System.Windows.Forms.Label
        Me.lbl051 = New System.Windows.Forms.Label
        Me.lbl050 = New System.Windows.Forms.Label
        Me.lbl049 = New System.Windows.Forms.Label
        Me.lbl048 = New System.Windows.Forms.Label
        Me.lbl046 = New System.Windows.Forms.Label
        Me.lbl045 = New System.Windows.Forms.Label
        Me.lbl044 = New System.Windows.Forms.Label
        Me.lbl043 = New System.Windows.Forms.Label
        Me.lbl042 = New System.Windows.Forms.Label
        Me.lbl041 = New System.Windows.Forms.Label
        Me.lbl040 = New System.Windows.Forms.Label
        Me.lbl039 = New System.Windows.Forms.Label
        Me.lbl038 = New System.Windows.Forms.Label
        Me.lbl037 = New System.Windows.Forms.Label
        Me.lbl036 = New System.Windows.Forms.Label
        Me.lbl035 = New System.Windows.Forms.Label
        Me.lbl034 = New System.Windows.Forms.Label
        Me.lbl033 = New System.Windows.Forms.Label
        Me.lbl032 = New System.Windows.Forms.Label
        Me.lbl031 = New System.Windows.Forms.Label
        Me.lbl030 = New System.Windows.Forms.Label
        Me.lbl028 = New System.Windows.Forms.Label
        Me.lbl027 = New System.Windows.Forms.Label
        Me.lbl026 = New System.Windows.Forms.Label
        Me.lbl025 = New System.Windows.Forms.Label
        Me.lbl024 = New System.Windows.Forms.Label
        Me.lbl023 = New System.Windows.Forms.Label
        Me.lbl022 = New System.Windows.Forms.Label
        Me.lbl021 = New System.Windows.Forms.Label
        Me.lbl020 = New System.Windows.Forms.Label
        Me.lbl019 = New System.Windows.Forms.Label
        Me.lbl018 = New System.Windows.Forms.Label
        Me.lbl017 = New System.Windows.Forms.Label
        Me.lbl016 = New System.Windows.Forms.Label
        Me.lbl015 = New System.Windows.Forms.Label
        Me.lbl014 = New System.Windows.Forms.Label
        Me.lbl013 = New System.Windows.Forms.Label
        Me.lbl012 = New System.Windows.Forms.Label
        Me.lbl011 = New System.Windows.Forms.Label
        Me.lbl010 = New System.Windows.Forms.Label
        Me.lbl009 = New System.Windows.Forms.Label
        Me.lbl008 = New System.Windows.Forms.Label
        Me.lbl007 = New System.Windows.Forms.Label
        Me.lbl006 = New System.Windows.Forms.Label
        Me.lbl005 = New System.Windows.Forms.Label
        Me.lbl004 = New System.Windows.Forms.Label
        Me.lbl003 = New System.Windows.Forms.Label
        Me.lbl002 = New System.Windows.Forms.Label
        Me.lbl001 = New System.Windows.Forms.Label
        Me.lbl0 = New System.Windows.Forms.Label
        Me.lbl7B = New System.Windows.Forms.Label
        Me.lbl6B = New System.Windows.Forms.Label
        Me.lbl5B = New System.Windows.Forms.Label
        Me.lbl4B = New System.Windows.Forms.Label
        Me.lbl3B = New System.Windows.Forms.Label
        Me.lbl2B = New System.Windows.Forms.Label
        Me.lbl1B = New System.Windows.Forms.Label
        Me.lbl8A = New System.Windows.Forms.Label
        Me.lbl7A = New System.Windows.Forms.Label
        Me.lbl6A = New System.Windows.Forms.Label
        Me.lbl5A = New System.Windows.Forms.Label
        Me.lbl4A = New System.Windows.Forms.Label
        Me.lbl3A = New System.Windows.Forms.Label
        Me.lbl2A = New System.Windows.Forms.Label
        Me.lbl1A = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lbl096
        '
        Me.lbl096.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl096.Location = New System.Drawing.Point(326, 271)
        Me.lbl096.Name = "lbl096"
        Me.lbl096.Size = New System.Drawing.Size(28, 18)
        Me.lbl096.TabIndex = 246
        Me.lbl096.Text = "Cm"
        Me.lbl096.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl064
        '
        Me.lbl064.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl064.Location = New System.Drawing.Point(326, 243)
        Me.lbl064.Name = "lbl064"
        Me.lbl064.Size = New System.Drawing.Size(28, 18)
        Me.lbl064.TabIndex = 212
        Me.lbl064.Text = "Gd"
        Me.lbl064.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl111
        '
        Me.lbl111.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl111.Location = New System.Drawing.Point(326, 215)
        Me.lbl111.Name = "lbl111"
        Me.lbl111.Size = New System.Drawing.Size(28, 18)
        Me.lbl111.TabIndex = 261
        Me.lbl111.Text = "Rg"
        Me.lbl111.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl079
        '
        Me.lbl079.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl079.Location = New System.Drawing.Point(326, 187)
        Me.lbl079.Name = "lbl079"
        Me.lbl079.Size = New System.Drawing.Size(28, 18)
        Me.lbl079.TabIndex = 227
        Me.lbl079.Text = "Au"
        Me.lbl079.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl047
        '
        Me.lbl047.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl047.Location = New System.Drawing.Point(326, 159)
        Me.lbl047.Name = "lbl047"
        Me.lbl047.Size = New System.Drawing.Size(28, 18)
        Me.lbl047.TabIndex = 193
        Me.lbl047.Text = "Ag"
        Me.lbl047.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl029
        '
        Me.lbl029.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl029.Location = New System.Drawing.Point(326, 131)
        Me.lbl029.Name = "lbl029"
        Me.lbl029.Size = New System.Drawing.Size(28, 18)
        Me.lbl029.TabIndex = 175
        Me.lbl029.Text = "Cu"
        Me.lbl029.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl103
        '
        Me.lbl103.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl103.Location = New System.Drawing.Point(550, 271)
        Me.lbl103.Name = "lbl103"
        Me.lbl103.Size = New System.Drawing.Size(28, 18)
        Me.lbl103.TabIndex = 253
        Me.lbl103.Text = "Lr"
        Me.lbl103.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl102
        '
        Me.lbl102.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl102.Location = New System.Drawing.Point(518, 271)
        Me.lbl102.Name = "lbl102"
        Me.lbl102.Size = New System.Drawing.Size(28, 18)
        Me.lbl102.TabIndex = 252
        Me.lbl102.Text = "No"
        Me.lbl102.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl101
        '
        Me.lbl101.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl101.Location = New System.Drawing.Point(486, 271)
        Me.lbl101.Name = "lbl101"
        Me.lbl101.Size = New System.Drawing.Size(28, 18)
        Me.lbl101.TabIndex = 251
        Me.lbl101.Text = "Md"
        Me.lbl101.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl100
        '
        Me.lbl100.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl100.Location = New System.Drawing.Point(454, 271)
        Me.lbl100.Name = "lbl100"
        Me.lbl100.Size = New System.Drawing.Size(28, 18)
        Me.lbl100.TabIndex = 250
        Me.lbl100.Text = "Fm"
        Me.lbl100.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl099
        '
        Me.lbl099.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl099.Location = New System.Drawing.Point(422, 271)
        Me.lbl099.Name = "lbl099"
        Me.lbl099.Size = New System.Drawing.Size(28, 18)
        Me.lbl099.TabIndex = 249
        Me.lbl099.Text = "Es"
        Me.lbl099.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl098
        '
        Me.lbl098.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl098.Location = New System.Drawing.Point(392, 271)
        Me.lbl098.Name = "lbl098"
        Me.lbl098.Size = New System.Drawing.Size(28, 18)
        Me.lbl098.TabIndex = 248
        Me.lbl098.Text = "Cf"
        Me.lbl098.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl097
        '
        Me.lbl097.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl097.Location = New System.Drawing.Point(358, 271)
        Me.lbl097.Name = "lbl097"
        Me.lbl097.Size = New System.Drawing.Size(28, 18)
        Me.lbl097.TabIndex = 247
        Me.lbl097.Text = "Bk"
        Me.lbl097.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl095
        '
        Me.lbl095.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl095.Location = New System.Drawing.Point(294, 271)
        Me.lbl095.Name = "lbl095"
        Me.lbl095.Size = New System.Drawing.Size(28, 18)
        Me.lbl095.TabIndex = 245
        Me.lbl095.Text = "Am"
        Me.lbl095.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl094
        '
        Me.lbl094.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl094.Location = New System.Drawing.Point(262, 271)
        Me.lbl094.Name = "lbl094"
        Me.lbl094.Size = New System.Drawing.Size(28, 18)
        Me.lbl094.TabIndex = 244
        Me.lbl094.Text = "Pu"
        Me.lbl094.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl093
        '
        Me.lbl093.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl093.Location = New System.Drawing.Point(230, 271)
        Me.lbl093.Name = "lbl093"
        Me.lbl093.Size = New System.Drawing.Size(28, 18)
        Me.lbl093.TabIndex = 243
        Me.lbl093.Text = "Np"
        Me.lbl093.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl092
        '
        Me.lbl092.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl092.Location = New System.Drawing.Point(198, 271)
        Me.lbl092.Name = "lbl092"
        Me.lbl092.Size = New System.Drawing.Size(28, 18)
        Me.lbl092.TabIndex = 242
        Me.lbl092.Text = "U"
        Me.lbl092.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl091
        '
        Me.lbl091.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl091.Location = New System.Drawing.Point(166, 271)
        Me.lbl091.Name = "lbl091"
        Me.lbl091.Size = New System.Drawing.Size(28, 18)
        Me.lbl091.TabIndex = 241
        Me.lbl091.Text = "Pa"
        Me.lbl091.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl090
        '
        Me.lbl090.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl090.Location = New System.Drawing.Point(134, 271)
        Me.lbl090.Name = "lbl090"
        Me.lbl090.Size = New System.Drawing.Size(28, 18)
        Me.lbl090.TabIndex = 240
        Me.lbl090.Text = "Th"
        Me.lbl090.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl089
        '
        Me.lbl089.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl089.Location = New System.Drawing.Point(102, 271)
        Me.lbl089.Name = "lbl089"
        Me.lbl089.Size = New System.Drawing.Size(28, 18)
        Me.lbl089.TabIndex = 239
        Me.lbl089.Text = "Ac"
        Me.lbl089.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblActinoid
        '
        Me.lblActinoid.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblActinoid.Location = New System.Drawing.Point(6, 271)
        Me.lblActinoid.Name = "lblActinoid"
        Me.lblActinoid.Size = New System.Drawing.Size(90, 18)
        Me.lblActinoid.TabIndex = 238
        Me.lblActinoid.Text = "Actinoid"
        Me.lblActinoid.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl071
        '
        Me.lbl071.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl071.Location = New System.Drawing.Point(550, 243)
        Me.lbl071.Name = "lbl071"
        Me.lbl071.Size = New System.Drawing.Size(28, 18)
        Me.lbl071.TabIndex = 219
        Me.lbl071.Text = "Lu"
        Me.lbl071.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl070
        '
        Me.lbl070.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl070.Location = New System.Drawing.Point(518, 243)
        Me.lbl070.Name = "lbl070"
        Me.lbl070.Size = New System.Drawing.Size(28, 18)
        Me.lbl070.TabIndex = 218
        Me.lbl070.Text = "Yb"
        Me.lbl070.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl069
        '
        Me.lbl069.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl069.Location = New System.Drawing.Point(486, 243)
        Me.lbl069.Name = "lbl069"
        Me.lbl069.Size = New System.Drawing.Size(28, 18)
        Me.lbl069.TabIndex = 217
        Me.lbl069.Text = "Tm"
        Me.lbl069.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl068
        '
        Me.lbl068.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl068.Location = New System.Drawing.Point(454, 243)
        Me.lbl068.Name = "lbl068"
        Me.lbl068.Size = New System.Drawing.Size(28, 18)
        Me.lbl068.TabIndex = 216
        Me.lbl068.Text = "Er"
        Me.lbl068.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl067
        '
        Me.lbl067.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl067.Location = New System.Drawing.Point(422, 243)
        Me.lbl067.Name = "lbl067"
        Me.lbl067.Size = New System.Drawing.Size(28, 18)
        Me.lbl067.TabIndex = 215
        Me.lbl067.Text = "Ho"
        Me.lbl067.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl066
        '
        Me.lbl066.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl066.Location = New System.Drawing.Point(392, 243)
        Me.lbl066.Name = "lbl066"
        Me.lbl066.Size = New System.Drawing.Size(28, 18)
        Me.lbl066.TabIndex = 214
        Me.lbl066.Text = "Dy"
        Me.lbl066.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl065
        '
        Me.lbl065.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl065.Location = New System.Drawing.Point(358, 243)
        Me.lbl065.Name = "lbl065"
        Me.lbl065.Size = New System.Drawing.Size(28, 18)
        Me.lbl065.TabIndex = 213
        Me.lbl065.Text = "Tb"
        Me.lbl065.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl063
        '
        Me.lbl063.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl063.Location = New System.Drawing.Point(294, 243)
        Me.lbl063.Name = "lbl063"
        Me.lbl063.Size = New System.Drawing.Size(28, 18)
        Me.lbl063.TabIndex = 211
        Me.lbl063.Text = "Eu"
        Me.lbl063.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl062
        '
        Me.lbl062.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl062.Location = New System.Drawing.Point(262, 243)
        Me.lbl062.Name = "lbl062"
        Me.lbl062.Size = New System.Drawing.Size(28, 18)
        Me.lbl062.TabIndex = 210
        Me.lbl062.Text = "Sm"
        Me.lbl062.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl061
        '
        Me.lbl061.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl061.Location = New System.Drawing.Point(230, 243)
        Me.lbl061.Name = "lbl061"
        Me.lbl061.Size = New System.Drawing.Size(28, 18)
        Me.lbl061.TabIndex = 209
        Me.lbl061.Text = "Pm"
        Me.lbl061.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl060
        '
        Me.lbl060.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl060.Location = New System.Drawing.Point(198, 243)
        Me.lbl060.Name = "lbl060"
        Me.lbl060.Size = New System.Drawing.Size(28, 18)
        Me.lbl060.TabIndex = 208
        Me.lbl060.Text = "Nd"
        Me.lbl060.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl059
        '
        Me.lbl059.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl059.Location = New System.Drawing.Point(166, 243)
        Me.lbl059.Name = "lbl059"
        Me.lbl059.Size = New System.Drawing.Size(28, 18)
        Me.lbl059.TabIndex = 207
        Me.lbl059.Text = "Pr"
        Me.lbl059.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl058
        '
        Me.lbl058.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl058.Location = New System.Drawing.Point(134, 243)
        Me.lbl058.Name = "lbl058"
        Me.lbl058.Size = New System.Drawing.Size(28, 18)
        Me.lbl058.TabIndex = 206
        Me.lbl058.Text = "Ce"
        Me.lbl058.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl057
        '
        Me.lbl057.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl057.Location = New System.Drawing.Point(102, 243)
        Me.lbl057.Name = "lbl057"
        Me.lbl057.Size = New System.Drawing.Size(28, 18)
        Me.lbl057.TabIndex = 205
        Me.lbl057.Text = "La"
        Me.lbl057.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLantanoid
        '
        Me.lblLantanoid.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblLantanoid.Location = New System.Drawing.Point(6, 243)
        Me.lblLantanoid.Name = "lblLantanoid"
        Me.lblLantanoid.Size = New System.Drawing.Size(92, 18)
        Me.lblLantanoid.TabIndex = 204
        Me.lblLantanoid.Text = "Lantanoid"
        Me.lblLantanoid.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl110
        '
        Me.lbl110.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl110.Location = New System.Drawing.Point(294, 215)
        Me.lbl110.Name = "lbl110"
        Me.lbl110.Size = New System.Drawing.Size(28, 18)
        Me.lbl110.TabIndex = 260
        Me.lbl110.Text = "Ds"
        Me.lbl110.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl109
        '
        Me.lbl109.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl109.Location = New System.Drawing.Point(262, 215)
        Me.lbl109.Name = "lbl109"
        Me.lbl109.Size = New System.Drawing.Size(28, 18)
        Me.lbl109.TabIndex = 259
        Me.lbl109.Text = "Mt"
        Me.lbl109.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl108
        '
        Me.lbl108.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl108.Location = New System.Drawing.Point(230, 215)
        Me.lbl108.Name = "lbl108"
        Me.lbl108.Size = New System.Drawing.Size(28, 18)
        Me.lbl108.TabIndex = 258
        Me.lbl108.Text = "Hs"
        Me.lbl108.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl107
        '
        Me.lbl107.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl107.Location = New System.Drawing.Point(198, 215)
        Me.lbl107.Name = "lbl107"
        Me.lbl107.Size = New System.Drawing.Size(28, 18)
        Me.lbl107.TabIndex = 257
        Me.lbl107.Text = "Bh"
        Me.lbl107.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl106
        '
        Me.lbl106.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl106.Location = New System.Drawing.Point(166, 215)
        Me.lbl106.Name = "lbl106"
        Me.lbl106.Size = New System.Drawing.Size(28, 18)
        Me.lbl106.TabIndex = 256
        Me.lbl106.Text = "Sg"
        Me.lbl106.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl105
        '
        Me.lbl105.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl105.Location = New System.Drawing.Point(134, 215)
        Me.lbl105.Name = "lbl105"
        Me.lbl105.Size = New System.Drawing.Size(28, 18)
        Me.lbl105.TabIndex = 255
        Me.lbl105.Text = "Db"
        Me.lbl105.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl104
        '
        Me.lbl104.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl104.Location = New System.Drawing.Point(102, 215)
        Me.lbl104.Name = "lbl104"
        Me.lbl104.Size = New System.Drawing.Size(28, 18)
        Me.lbl104.TabIndex = 254
        Me.lbl104.Text = "Rf"
        Me.lbl104.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAc
        '
        Me.lblAc.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblAc.Location = New System.Drawing.Point(70, 215)
        Me.lblAc.Name = "lblAc"
        Me.lblAc.Size = New System.Drawing.Size(28, 18)
        Me.lblAc.TabIndex = 237
        Me.lblAc.Text = "Ac"
        Me.lblAc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl088
        '
        Me.lbl088.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl088.Location = New System.Drawing.Point(40, 215)
        Me.lbl088.Name = "lbl088"
        Me.lbl088.Size = New System.Drawing.Size(28, 18)
        Me.lbl088.TabIndex = 236
        Me.lbl088.Text = "Ra"
        Me.lbl088.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl087
        '
        Me.lbl087.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl087.Location = New System.Drawing.Point(6, 215)
        Me.lbl087.Name = "lbl087"
        Me.lbl087.Size = New System.Drawing.Size(28, 18)
        Me.lbl087.TabIndex = 235
        Me.lbl087.Text = "Fr"
        Me.lbl087.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl086
        '
        Me.lbl086.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl086.Location = New System.Drawing.Point(550, 187)
        Me.lbl086.Name = "lbl086"
        Me.lbl086.Size = New System.Drawing.Size(28, 18)
        Me.lbl086.TabIndex = 234
        Me.lbl086.Text = "Rn"
        Me.lbl086.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl085
        '
        Me.lbl085.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl085.Location = New System.Drawing.Point(518, 187)
        Me.lbl085.Name = "lbl085"
        Me.lbl085.Size = New System.Drawing.Size(28, 18)
        Me.lbl085.TabIndex = 233
        Me.lbl085.Text = "At"
        Me.lbl085.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl084
        '
        Me.lbl084.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl084.Location = New System.Drawing.Point(486, 187)
        Me.lbl084.Name = "lbl084"
        Me.lbl084.Size = New System.Drawing.Size(28, 18)
        Me.lbl084.TabIndex = 232
        Me.lbl084.Text = "Po"
        Me.lbl084.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl083
        '
        Me.lbl083.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl083.Location = New System.Drawing.Point(454, 187)
        Me.lbl083.Name = "lbl083"
        Me.lbl083.Size = New System.Drawing.Size(28, 18)
        Me.lbl083.TabIndex = 231
        Me.lbl083.Text = "Bi"
        Me.lbl083.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl082
        '
        Me.lbl082.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl082.Location = New System.Drawing.Point(422, 187)
        Me.lbl082.Name = "lbl082"
        Me.lbl082.Size = New System.Drawing.Size(28, 18)
        Me.lbl082.TabIndex = 230
        Me.lbl082.Text = "Pb"
        Me.lbl082.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl081
        '
        Me.lbl081.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl081.Location = New System.Drawing.Point(392, 187)
        Me.lbl081.Name = "lbl081"
        Me.lbl081.Size = New System.Drawing.Size(28, 18)
        Me.lbl081.TabIndex = 229
        Me.lbl081.Text = "Tl"
        Me.lbl081.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl080
        '
        Me.lbl080.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl080.Location = New System.Drawing.Point(358, 187)
        Me.lbl080.Name = "lbl080"
        Me.lbl080.Size = New System.Drawing.Size(28, 18)
        Me.lbl080.TabIndex = 228
        Me.lbl080.Text = "Hg"
        Me.lbl080.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl078
        '
        Me.lbl078.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl078.Location = New System.Drawing.Point(294, 187)
        Me.lbl078.Name = "lbl078"
        Me.lbl078.Size = New System.Drawing.Size(28, 18)
        Me.lbl078.TabIndex = 226
        Me.lbl078.Text = "Pt"
        Me.lbl078.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl077
        '
        Me.lbl077.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl077.Location = New System.Drawing.Point(262, 187)
        Me.lbl077.Name = "lbl077"
        Me.lbl077.Size = New System.Drawing.Size(28, 18)
        Me.lbl077.TabIndex = 225
        Me.lbl077.Text = "Ir"
        Me.lbl077.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl076
        '
        Me.lbl076.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl076.Location = New System.Drawing.Point(230, 187)
        Me.lbl076.Name = "lbl076"
        Me.lbl076.Size = New System.Drawing.Size(28, 18)
        Me.lbl076.TabIndex = 224
        Me.lbl076.Text = "Os"
        Me.lbl076.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl075
        '
        Me.lbl075.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl075.Location = New System.Drawing.Point(198, 187)
        Me.lbl075.Name = "lbl075"
        Me.lbl075.Size = New System.Drawing.Size(28, 18)
        Me.lbl075.TabIndex = 223
        Me.lbl075.Text = "Re"
        Me.lbl075.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl074
        '
        Me.lbl074.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl074.Location = New System.Drawing.Point(166, 187)
        Me.lbl074.Name = "lbl074"
        Me.lbl074.Size = New System.Drawing.Size(28, 18)
        Me.lbl074.TabIndex = 222
        Me.lbl074.Text = "W"
        Me.lbl074.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl073
        '
        Me.lbl073.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl073.Location = New System.Drawing.Point(134, 187)
        Me.lbl073.Name = "lbl073"
        Me.lbl073.Size = New System.Drawing.Size(28, 18)
        Me.lbl073.TabIndex = 221
        Me.lbl073.Text = "Ta"
        Me.lbl073.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl072
        '
        Me.lbl072.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl072.Location = New System.Drawing.Point(102, 187)
        Me.lbl072.Name = "lbl072"
        Me.lbl072.Size = New System.Drawing.Size(28, 18)
        Me.lbl072.TabIndex = 220
        Me.lbl072.Text = "Hf"
        Me.lbl072.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLa
        '
        Me.lblLa.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblLa.Location = New System.Drawing.Point(70, 187)
        Me.lblLa.Name = "lblLa"
        Me.lblLa.Size = New System.Drawing.Size(28, 18)
        Me.lblLa.TabIndex = 203
        Me.lblLa.Text = "La"
        Me.lblLa.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl056
        '
        Me.lbl056.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl056.Location = New System.Drawing.Point(40, 187)
        Me.lbl056.Name = "lbl056"
        Me.lbl056.Size = New System.Drawing.Size(28, 18)
        Me.lbl056.TabIndex = 202
        Me.lbl056.Text = "Ba"
        Me.lbl056.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl055
        '
        Me.lbl055.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl055.Location = New System.Drawing.Point(6, 187)
        Me.lbl055.Name = "lbl055"
        Me.lbl055.Size = New System.Drawing.Size(28, 18)
        Me.lbl055.TabIndex = 201
        Me.lbl055.Text = "Cs"
        Me.lbl055.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl054
        '
        Me.lbl054.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl054.Location = New System.Drawing.Point(550, 159)
        Me.lbl054.Name = "lbl054"
        Me.lbl054.Size = New System.Drawing.Size(28, 18)
        Me.lbl054.TabIndex = 200
        Me.lbl054.Text = "Xe"
        Me.lbl054.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl053
        '
        Me.lbl053.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl053.Location = New System.Drawing.Point(518, 159)
        Me.lbl053.Name = "lbl053"
        Me.lbl053.Size = New System.Drawing.Size(28, 18)
        Me.lbl053.TabIndex = 199
        Me.lbl053.Text = "I"
        Me.lbl053.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl052
        '
        Me.lbl052.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl052.Location = New System.Drawing.Point(486, 159)
        Me.lbl052.Name = "lbl052"
        Me.lbl052.Size = New System.Drawing.Size(28, 18)
        Me.lbl052.TabIndex = 198
        Me.lbl052.Text = "Te"
        Me.lbl052.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl051
        '
        Me.lbl051.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl051.Location = New System.Drawing.Point(454, 159)
        Me.lbl051.Name = "lbl051"
        Me.lbl051.Size = New System.Drawing.Size(28, 18)
        Me.lbl051.TabIndex = 197
        Me.lbl051.Text = "Sb"
        Me.lbl051.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl050
        '
        Me.lbl050.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl050.Location = New System.Drawing.Point(422, 159)
        Me.lbl050.Name = "lbl050"
        Me.lbl050.Size = New System.Drawing.Size(28, 18)
        Me.lbl050.TabIndex = 196
        Me.lbl050.Text = "Sn"
        Me.lbl050.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl049
        '
        Me.lbl049.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl049.Location = New System.Drawing.Point(392, 159)
        Me.lbl049.Name = "lbl049"
        Me.lbl049.Size = New System.Drawing.Size(28, 18)
        Me.lbl049.TabIndex = 195
        Me.lbl049.Text = "In"
        Me.lbl049.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl048
        '
        Me.lbl048.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl048.Location = New System.Drawing.Point(358, 159)
        Me.lbl048.Name = "lbl048"
        Me.lbl048.Size = New System.Drawing.Size(28, 18)
        Me.lbl048.TabIndex = 194
        Me.lbl048.Text = "Cd"
        Me.lbl048.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl046
        '
        Me.lbl046.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl046.Location = New System.Drawing.Point(294, 159)
        Me.lbl046.Name = "lbl046"
        Me.lbl046.Size = New System.Drawing.Size(28, 18)
        Me.lbl046.TabIndex = 192
        Me.lbl046.Text = "Pd"
        Me.lbl046.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl045
        '
        Me.lbl045.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl045.Location = New System.Drawing.Point(262, 159)
        Me.lbl045.Name = "lbl045"
        Me.lbl045.Size = New System.Drawing.Size(28, 18)
        Me.lbl045.TabIndex = 191
        Me.lbl045.Text = "Rh"
        Me.lbl045.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl044
        '
        Me.lbl044.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl044.Location = New System.Drawing.Point(230, 159)
        Me.lbl044.Name = "lbl044"
        Me.lbl044.Size = New System.Drawing.Size(28, 18)
        Me.lbl044.TabIndex = 190
        Me.lbl044.Text = "Ru"
        Me.lbl044.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl043
        '
        Me.lbl043.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl043.Location = New System.Drawing.Point(198, 159)
        Me.lbl043.Name = "lbl043"
        Me.lbl043.Size = New System.Drawing.Size(28, 18)
        Me.lbl043.TabIndex = 189
        Me.lbl043.Text = "Tc"
        Me.lbl043.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl042
        '
        Me.lbl042.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl042.Location = New System.Drawing.Point(166, 159)
        Me.lbl042.Name = "lbl042"
        Me.lbl042.Size = New System.Drawing.Size(28, 18)
        Me.lbl042.TabIndex = 188
        Me.lbl042.Text = "Mo"
        Me.lbl042.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl041
        '
        Me.lbl041.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl041.Location = New System.Drawing.Point(134, 159)
        Me.lbl041.Name = "lbl041"
        Me.lbl041.Size = New System.Drawing.Size(28, 18)
        Me.lbl041.TabIndex = 187
        Me.lbl041.Text = "Nb"
        Me.lbl041.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl040
        '
        Me.lbl040.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl040.Location = New System.Drawing.Point(102, 159)
        Me.lbl040.Name = "lbl040"
        Me.lbl040.Size = New System.Drawing.Size(28, 18)
        Me.lbl040.TabIndex = 186
        Me.lbl040.Text = "Zr"
        Me.lbl040.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl039
        '
        Me.lbl039.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl039.Location = New System.Drawing.Point(70, 159)
        Me.lbl039.Name = "lbl039"
        Me.lbl039.Size = New System.Drawing.Size(28, 18)
        Me.lbl039.TabIndex = 185
        Me.lbl039.Text = "Y"
        Me.lbl039.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl038
        '
        Me.lbl038.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl038.Location = New System.Drawing.Point(40, 159)
        Me.lbl038.Name = "lbl038"
        Me.lbl038.Size = New System.Drawing.Size(28, 18)
        Me.lbl038.TabIndex = 184
        Me.lbl038.Text = "Sr"
        Me.lbl038.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl037
        '
        Me.lbl037.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl037.Location = New System.Drawing.Point(6, 159)
        Me.lbl037.Name = "lbl037"
        Me.lbl037.Size = New System.Drawing.Size(28, 18)
        Me.lbl037.TabIndex = 183
        Me.lbl037.Text = "Rb"
        Me.lbl037.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl036
        '
        Me.lbl036.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl036.Location = New System.Drawing.Point(550, 131)
        Me.lbl036.Name = "lbl036"
        Me.lbl036.Size = New System.Drawing.Size(28, 18)
        Me.lbl036.TabIndex = 182
        Me.lbl036.Text = "Kr"
        Me.lbl036.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl035
        '
        Me.lbl035.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl035.Location = New System.Drawing.Point(518, 131)
        Me.lbl035.Name = "lbl035"
        Me.lbl035.Size = New System.Drawing.Size(28, 18)
        Me.lbl035.TabIndex = 181
        Me.lbl035.Text = "Br"
        Me.lbl035.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl034
        '
        Me.lbl034.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl034.Location = New System.Drawing.Point(486, 131)
        Me.lbl034.Name = "lbl034"
        Me.lbl034.Size = New System.Drawing.Size(28, 18)
        Me.lbl034.TabIndex = 180
        Me.lbl034.Text = "Se"
        Me.lbl034.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl033
        '
        Me.lbl033.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl033.Location = New System.Drawing.Point(454, 131)
        Me.lbl033.Name = "lbl033"
        Me.lbl033.Size = New System.Drawing.Size(28, 18)
        Me.lbl033.TabIndex = 179
        Me.lbl033.Text = "As"
        Me.lbl033.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl032
        '
        Me.lbl032.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl032.Location = New System.Drawing.Point(422, 131)
        Me.lbl032.Name = "lbl032"
        Me.lbl032.Size = New System.Drawing.Size(28, 18)
        Me.lbl032.TabIndex = 178
        Me.lbl032.Text = "Ge"
        Me.lbl032.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl031
        '
        Me.lbl031.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl031.Location = New System.Drawing.Point(392, 131)
        Me.lbl031.Name = "lbl031"
        Me.lbl031.Size = New System.Drawing.Size(28, 18)
        Me.lbl031.TabIndex = 177
        Me.lbl031.Text = "Ga"
        Me.lbl031.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl030
        '
        Me.lbl030.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl030.Location = New System.Drawing.Point(358, 131)
        Me.lbl030.Name = "lbl030"
        Me.lbl030.Size = New System.Drawing.Size(28, 18)
        Me.lbl030.TabIndex = 176
        Me.lbl030.Text = "Zn"
        Me.lbl030.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl028
        '
        Me.lbl028.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl028.Location = New System.Drawing.Point(294, 131)
        Me.lbl028.Name = "lbl028"
        Me.lbl028.Size = New System.Drawing.Size(28, 18)
        Me.lbl028.TabIndex = 174
        Me.lbl028.Text = "Ni"
        Me.lbl028.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl027
        '
        Me.lbl027.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl027.Location = New System.Drawing.Point(262, 131)
        Me.lbl027.Name = "lbl027"
        Me.lbl027.Size = New System.Drawing.Size(28, 18)
        Me.lbl027.TabIndex = 173
        Me.lbl027.Text = "Co"
        Me.lbl027.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl026
        '
        Me.lbl026.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl026.Location = New System.Drawing.Point(230, 131)
        Me.lbl026.Name = "lbl026"
        Me.lbl026.Size = New System.Drawing.Size(28, 18)
        Me.lbl026.TabIndex = 172
        Me.lbl026.Text = "Fe"
        Me.lbl026.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl025
        '
        Me.lbl025.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl025.Location = New System.Drawing.Point(198, 131)
        Me.lbl025.Name = "lbl025"
        Me.lbl025.Size = New System.Drawing.Size(28, 18)
        Me.lbl025.TabIndex = 171
        Me.lbl025.Text = "Mn"
        Me.lbl025.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl024
        '
        Me.lbl024.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl024.Location = New System.Drawing.Point(166, 131)
        Me.lbl024.Name = "lbl024"
        Me.lbl024.Size = New System.Drawing.Size(28, 18)
        Me.lbl024.TabIndex = 170
        Me.lbl024.Text = "Cr"
        Me.lbl024.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl023
        '
        Me.lbl023.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl023.Location = New System.Drawing.Point(134, 131)
        Me.lbl023.Name = "lbl023"
        Me.lbl023.Size = New System.Drawing.Size(28, 18)
        Me.lbl023.TabIndex = 169
        Me.lbl023.Text = "V"
        Me.lbl023.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl022
        '
        Me.lbl022.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl022.Location = New System.Drawing.Point(102, 131)
        Me.lbl022.Name = "lbl022"
        Me.lbl022.Size = New System.Drawing.Size(28, 18)
        Me.lbl022.TabIndex = 168
        Me.lbl022.Text = "Ti"
        Me.lbl022.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl021
        '
        Me.lbl021.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl021.Location = New System.Drawing.Point(70, 131)
        Me.lbl021.Name = "lbl021"
        Me.lbl021.Size = New System.Drawing.Size(28, 18)
        Me.lbl021.TabIndex = 167
        Me.lbl021.Text = "Sc"
        Me.lbl021.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl020
        '
        Me.lbl020.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl020.Location = New System.Drawing.Point(40, 131)
        Me.lbl020.Name = "lbl020"
        Me.lbl020.Size = New System.Drawing.Size(28, 18)
        Me.lbl020.TabIndex = 166
        Me.lbl020.Text = "Ca"
        Me.lbl020.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl019
        '
        Me.lbl019.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl019.Location = New System.Drawing.Point(6, 131)
        Me.lbl019.Name = "lbl019"
        Me.lbl019.Size = New System.Drawing.Size(28, 18)
        Me.lbl019.TabIndex = 165
        Me.lbl019.Text = "K"
        Me.lbl019.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl018
        '
        Me.lbl018.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl018.Location = New System.Drawing.Point(550, 103)
        Me.lbl018.Name = "lbl018"
        Me.lbl018.Size = New System.Drawing.Size(28, 18)
        Me.lbl018.TabIndex = 164
        Me.lbl018.Text = "Ar"
        Me.lbl018.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl017
        '
        Me.lbl017.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl017.Location = New System.Drawing.Point(518, 103)
        Me.lbl017.Name = "lbl017"
        Me.lbl017.Size = New System.Drawing.Size(28, 18)
        Me.lbl017.TabIndex = 163
        Me.lbl017.Text = "Cl"
        Me.lbl017.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl016
        '
        Me.lbl016.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl016.Location = New System.Drawing.Point(486, 103)
        Me.lbl016.Name = "lbl016"
        Me.lbl016.Size = New System.Drawing.Size(28, 18)
        Me.lbl016.TabIndex = 162
        Me.lbl016.Text = "S"
        Me.lbl016.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl015
        '
        Me.lbl015.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl015.Location = New System.Drawing.Point(454, 103)
        Me.lbl015.Name = "lbl015"
        Me.lbl015.Size = New System.Drawing.Size(28, 18)
        Me.lbl015.TabIndex = 161
        Me.lbl015.Text = "P"
        Me.lbl015.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl014
        '
        Me.lbl014.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl014.Location = New System.Drawing.Point(422, 103)
        Me.lbl014.Name = "lbl014"
        Me.lbl014.Size = New System.Drawing.Size(28, 18)
        Me.lbl014.TabIndex = 160
        Me.lbl014.Text = "Si"
        Me.lbl014.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl013
        '
        Me.lbl013.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl013.Location = New System.Drawing.Point(392, 103)
        Me.lbl013.Name = "lbl013"
        Me.lbl013.Size = New System.Drawing.Size(28, 18)
        Me.lbl013.TabIndex = 159
        Me.lbl013.Text = "Al"
        Me.lbl013.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl012
        '
        Me.lbl012.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl012.Location = New System.Drawing.Point(40, 103)
        Me.lbl012.Name = "lbl012"
        Me.lbl012.Size = New System.Drawing.Size(28, 18)
        Me.lbl012.TabIndex = 158
        Me.lbl012.Text = "Mg"
        Me.lbl012.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl011
        '
        Me.lbl011.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl011.Location = New System.Drawing.Point(6, 103)
        Me.lbl011.Name = "lbl011"
        Me.lbl011.Size = New System.Drawing.Size(28, 18)
        Me.lbl011.TabIndex = 157
        Me.lbl011.Text = "Na"
        Me.lbl011.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl010
        '
        Me.lbl010.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl010.Location = New System.Drawing.Point(550, 75)
        Me.lbl010.Name = "lbl010"
        Me.lbl010.Size = New System.Drawing.Size(28, 18)
        Me.lbl010.TabIndex = 156
        Me.lbl010.Text = "Ne"
        Me.lbl010.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl009
        '
        Me.lbl009.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl009.Location = New System.Drawing.Point(518, 75)
        Me.lbl009.Name = "lbl009"
        Me.lbl009.Size = New System.Drawing.Size(28, 18)
        Me.lbl009.TabIndex = 155
        Me.lbl009.Text = "F"
        Me.lbl009.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl008
        '
        Me.lbl008.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl008.Location = New System.Drawing.Point(486, 75)
        Me.lbl008.Name = "lbl008"
        Me.lbl008.Size = New System.Drawing.Size(28, 18)
        Me.lbl008.TabIndex = 154
        Me.lbl008.Text = "O"
        Me.lbl008.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl007
        '
        Me.lbl007.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl007.Location = New System.Drawing.Point(454, 75)
        Me.lbl007.Name = "lbl007"
        Me.lbl007.Size = New System.Drawing.Size(28, 18)
        Me.lbl007.TabIndex = 153
        Me.lbl007.Text = "N"
        Me.lbl007.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl006
        '
        Me.lbl006.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl006.Location = New System.Drawing.Point(422, 75)
        Me.lbl006.Name = "lbl006"
        Me.lbl006.Size = New System.Drawing.Size(28, 18)
        Me.lbl006.TabIndex = 152
        Me.lbl006.Text = "C"
        Me.lbl006.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl005
        '
        Me.lbl005.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl005.Location = New System.Drawing.Point(392, 75)
        Me.lbl005.Name = "lbl005"
        Me.lbl005.Size = New System.Drawing.Size(28, 18)
        Me.lbl005.TabIndex = 151
        Me.lbl005.Text = "B"
        Me.lbl005.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl004
        '
        Me.lbl004.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl004.Location = New System.Drawing.Point(40, 75)
        Me.lbl004.Name = "lbl004"
        Me.lbl004.Size = New System.Drawing.Size(28, 18)
        Me.lbl004.TabIndex = 150
        Me.lbl004.Text = "Be"
        Me.lbl004.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl003
        '
        Me.lbl003.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl003.Location = New System.Drawing.Point(6, 75)
        Me.lbl003.Name = "lbl003"
        Me.lbl003.Size = New System.Drawing.Size(28, 18)
        Me.lbl003.TabIndex = 149
        Me.lbl003.Text = "Li"
        Me.lbl003.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl002
        '
        Me.lbl002.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl002.Location = New System.Drawing.Point(550, 47)
        Me.lbl002.Name = "lbl002"
        Me.lbl002.Size = New System.Drawing.Size(28, 18)
        Me.lbl002.TabIndex = 148
        Me.lbl002.Text = "He"
        Me.lbl002.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl001
        '
        Me.lbl001.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl001.Location = New System.Drawing.Point(6, 47)
        Me.lbl001.Name = "lbl001"
        Me.lbl001.Size = New System.Drawing.Size(28, 18)
        Me.lbl001.TabIndex = 147
        Me.lbl001.Text = "H"
        Me.lbl001.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl0
        '
        Me.lbl0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl0.Location = New System.Drawing.Point(550, 9)
        Me.lbl0.Name = "lbl0"
        Me.lbl0.Size = New System.Drawing.Size(28, 18)
        Me.lbl0.TabIndex = 146
        Me.lbl0.Text = "0"
        Me.lbl0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl7B
        '
        Me.lbl7B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl7B.Location = New System.Drawing.Point(518, 9)
        Me.lbl7B.Name = "lbl7B"
        Me.lbl7B.Size = New System.Drawing.Size(28, 18)
        Me.lbl7B.TabIndex = 145
        Me.lbl7B.Text = "7B"
        Me.lbl7B.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl6B
        '
        Me.lbl6B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl6B.Location = New System.Drawing.Point(486, 9)
        Me.lbl6B.Name = "lbl6B"
        Me.lbl6B.Size = New System.Drawing.Size(28, 18)
        Me.lbl6B.TabIndex = 144
        Me.lbl6B.Text = "6B"
        Me.lbl6B.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl5B
        '
        Me.lbl5B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl5B.Location = New System.Drawing.Point(454, 9)
        Me.lbl5B.Name = "lbl5B"
        Me.lbl5B.Size = New System.Drawing.Size(28, 18)
        Me.lbl5B.TabIndex = 143
        Me.lbl5B.Text = "5B"
        Me.lbl5B.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl4B
        '
        Me.lbl4B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl4B.Location = New System.Drawing.Point(422, 9)
        Me.lbl4B.Name = "lbl4B"
        Me.lbl4B.Size = New System.Drawing.Size(28, 18)
        Me.lbl4B.TabIndex = 142
        Me.lbl4B.Text = "4B"
        Me.lbl4B.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl3B
        '
        Me.lbl3B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl3B.Location = New System.Drawing.Point(390, 9)
        Me.lbl3B.Name = "lbl3B"
        Me.lbl3B.Size = New System.Drawing.Size(28, 18)
        Me.lbl3B.TabIndex = 141
        Me.lbl3B.Text = "3B"
        Me.lbl3B.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl2B
        '
        Me.lbl2B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl2B.Location = New System.Drawing.Point(358, 9)
        Me.lbl2B.Name = "lbl2B"
        Me.lbl2B.Size = New System.Drawing.Size(28, 18)
        Me.lbl2B.TabIndex = 140
        Me.lbl2B.Text = "2B"
        Me.lbl2B.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl1B
        '
        Me.lbl1B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl1B.Location = New System.Drawing.Point(326, 9)
        Me.lbl1B.Name = "lbl1B"
        Me.lbl1B.Size = New System.Drawing.Size(28, 18)
        Me.lbl1B.TabIndex = 139
        Me.lbl1B.Text = "1B"
        Me.lbl1B.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl8A
        '
        Me.lbl8A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl8A.Location = New System.Drawing.Point(230, 9)
        Me.lbl8A.Name = "lbl8A"
        Me.lbl8A.Size = New System.Drawing.Size(92, 18)
        Me.lbl8A.TabIndex = 138
        Me.lbl8A.Text = "8A"
        Me.lbl8A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl7A
        '
        Me.lbl7A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl7A.Location = New System.Drawing.Point(198, 9)
        Me.lbl7A.Name = "lbl7A"
        Me.lbl7A.Size = New System.Drawing.Size(28, 18)
        Me.lbl7A.TabIndex = 137
        Me.lbl7A.Text = "7A"
        Me.lbl7A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl6A
        '
        Me.lbl6A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl6A.Location = New System.Drawing.Point(166, 9)
        Me.lbl6A.Name = "lbl6A"
        Me.lbl6A.Size = New System.Drawing.Size(28, 18)
        Me.lbl6A.TabIndex = 136
        Me.lbl6A.Text = "6A"
        Me.lbl6A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl5A
        '
        Me.lbl5A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl5A.Location = New System.Drawing.Point(134, 9)
        Me.lbl5A.Name = "lbl5A"
        Me.lbl5A.Size = New System.Drawing.Size(28, 18)
        Me.lbl5A.TabIndex = 135
        Me.lbl5A.Text = "5A"
        Me.lbl5A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl4A
        '
        Me.lbl4A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl4A.Location = New System.Drawing.Point(102, 9)
        Me.lbl4A.Name = "lbl4A"
        Me.lbl4A.Size = New System.Drawing.Size(28, 18)
        Me.lbl4A.TabIndex = 134
        Me.lbl4A.Text = "4A"
        Me.lbl4A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl3A
        '
        Me.lbl3A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl3A.Location = New System.Drawing.Point(70, 9)
        Me.lbl3A.Name = "lbl3A"
        Me.lbl3A.Size = New System.Drawing.Size(28, 18)
        Me.lbl3A.TabIndex = 133
        Me.lbl3A.Text = "3A"
        Me.lbl3A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl2A
        '
        Me.lbl2A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl2A.Location = New System.Drawing.Point(38, 9)
        Me.lbl2A.Name = "lbl2A"
        Me.lbl2A.Size = New System.Drawing.Size(28, 18)
        Me.lbl2A.TabIndex = 132
        Me.lbl2A.Text = "2A"
        Me.lbl2A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl1A
        '
        Me.lbl1A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl1A.Location = New System.Drawing.Point(6, 9)
        Me.lbl1A.Name = "lbl1A"
        Me.lbl1A.Size = New System.Drawing.Size(28, 18)
        Me.lbl1A.TabIndex = 131
        Me.lbl1A.Text = "1A"
        Me.lbl1A.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ElementTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbl096)
        Me.Controls.Add(Me.lbl064)
        Me.Controls.Add(Me.lbl111)
        Me.Controls.Add(Me.lbl079)
        Me.Controls.Add(Me.lbl047)
        Me.Controls.Add(Me.lbl029)
        Me.Controls.Add(Me.lbl103)
        Me.Controls.Add(Me.lbl102)
        Me.Controls.Add(Me.lbl101)
        Me.Controls.Add(Me.lbl100)
        Me.Controls.Add(Me.lbl099)
        Me.Controls.Add(Me.lbl098)
        Me.Controls.Add(Me.lbl097)
        Me.Controls.Add(Me.lbl095)
        Me.Controls.Add(Me.lbl094)
        Me.Controls.Add(Me.lbl093)
        Me.Controls.Add(Me.lbl092)
        Me.Controls.Add(Me.lbl091)
        Me.Controls.Add(Me.lbl090)
        Me.Controls.Add(Me.lbl089)
        Me.Controls.Add(Me.lblActinoid)
        Me.Controls.Add(Me.lbl071)
        Me.Controls.Add(Me.lbl070)
        Me.Controls.Add(Me.lbl069)
        Me.Controls.Add(Me.lbl068)
        Me.Controls.Add(Me.lbl067)
        Me.Controls.Add(Me.lbl066)
        Me.Controls.Add(Me.lbl065)
        Me.Controls.Add(Me.lbl063)
        Me.Controls.Add(Me.lbl062)
        Me.Controls.Add(Me.lbl061)
        Me.Controls.Add(Me.lbl060)
        Me.Controls.Add(Me.lbl059)
        Me.Controls.Add(Me.lbl058)
        Me.Controls.Add(Me.lbl057)
        Me.Controls.Add(Me.lblLantanoid)
        Me.Controls.Add(Me.lbl110)
        Me.Controls.Add(Me.lbl109)
        Me.Controls.Add(Me.lbl108)
        Me.Controls.Add(Me.lbl107)
        Me.Controls.Add(Me.lbl106)
        Me.Controls.Add(Me.lbl105)
        Me.Controls.Add(Me.lbl104)
        Me.Controls.Add(Me.lblAc)
        Me.Controls.Add(Me.lbl088)
        Me.Controls.Add(Me.lbl087)
        Me.Controls.Add(Me.lbl086)
        Me.Controls.Add(Me.lbl085)
        Me.Controls.Add(Me.lbl084)
        Me.Controls.Add(Me.lbl083)
        Me.Controls.Add(Me.lbl082)
        Me.Controls.Add(Me.lbl081)
        Me.Controls.Add(Me.lbl080)
        Me.Controls.Add(Me.lbl078)
        Me.Controls.Add(Me.lbl077)
        Me.Controls.Add(Me.lbl076)
        Me.Controls.Add(Me.lbl075)
        Me.Controls.Add(Me.lbl074)
        Me.Controls.Add(Me.lbl073)
        Me.Controls.Add(Me.lbl072)
        Me.Controls.Add(Me.lblLa)
        Me.Controls.Add(Me.lbl056)
        Me.Controls.Add(Me.lbl055)
        Me.Controls.Add(Me.lbl054)
        Me.Controls.Add(Me.lbl053)
        Me.Controls.Add(Me.lbl052)
        Me.Controls.Add(Me.lbl051)
        Me.Controls.Add(Me.lbl050)
        Me.Controls.Add(Me.lbl049)
        Me.Controls.Add(Me.lbl048)
        Me.Controls.Add(Me.lbl046)
        Me.Controls.Add(Me.lbl045)
        Me.Controls.Add(Me.lbl044)
        Me.Controls.Add(Me.lbl043)
        Me.Controls.Add(Me.lbl042)
        Me.Controls.Add(Me.lbl041)
        Me.Controls.Add(Me.lbl040)
        Me.Controls.Add(Me.lbl039)
        Me.Controls.Add(Me.lbl038)
        Me.Controls.Add(Me.lbl037)
        Me.Controls.Add(Me.lbl036)
        Me.Controls.Add(Me.lbl035)
        Me.Controls.Add(Me.lbl034)
        Me.Controls.Add(Me.lbl033)
        Me.Controls.Add(Me.lbl032)
        Me.Controls.Add(Me.lbl031)
        Me.Controls.Add(Me.lbl030)
        Me.Controls.Add(Me.lbl028)
        Me.Controls.Add(Me.lbl027)
        Me.Controls.Add(Me.lbl026)
        Me.Controls.Add(Me.lbl025)
        Me.Controls.Add(Me.lbl024)
        Me.Controls.Add(Me.lbl023)
        Me.Controls.Add(Me.lbl022)
        Me.Controls.Add(Me.lbl021)
        Me.Controls.Add(Me.lbl020)
        Me.Controls.Add(Me.lbl019)
        Me.Controls.Add(Me.lbl018)
        Me.Controls.Add(Me.lbl017)
        Me.Controls.Add(Me.lbl016)
        Me.Controls.Add(Me.lbl015)
        Me.Controls.Add(Me.lbl014)
        Me.Controls.Add(Me.lbl013)
        Me.Controls.Add(Me.lbl012)
        Me.Controls.Add(Me.lbl011)
        Me.Controls.Add(Me.lbl010)
        Me.Controls.Add(Me.lbl009)
        Me.Controls.Add(Me.lbl008)
        Me.Controls.Add(Me.lbl007)
        Me.Controls.Add(Me.lbl006)
        Me.Controls.Add(Me.lbl005)
        Me.Controls.Add(Me.lbl004)
        Me.Controls.Add(Me.lbl003)
        Me.Controls.Add(Me.lbl002)
        Me.Controls.Add(Me.lbl001)
        Me.Controls.Add(Me.lbl0)
        Me.Controls.Add(Me.lbl7B)
        Me.Controls.Add(Me.lbl6B)
        Me.Controls.Add(Me.lbl5B)
        Me.Controls.Add(Me.lbl4B)
        Me.Controls.Add(Me.lbl3B)
        Me.Controls.Add(Me.lbl2B)
        Me.Controls.Add(Me.lbl1B)
        Me.Controls.Add(Me.lbl8A)
        Me.Controls.Add(Me.lbl7A)
        Me.Controls.Add(Me.lbl6A)
        Me.Controls.Add(Me.lbl5A)
        Me.Controls.Add(Me.lbl4A)
        Me.Controls.Add(Me.lbl3A)
        Me.Controls.Add(Me.lbl2A)
        Me.Controls.Add(Me.lbl1A)
        Me.Name = "cElementTable"
        Me.Size = New System.Drawing.Size(584, 299)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbl096 As System.Windows.Forms.Label
    Friend WithEvents lbl064 As System.Windows.Forms.Label
    Friend WithEvents lbl111 As System.Windows.Forms.Label
    Friend WithEvents lbl079 As System.Windows.Forms.Label
    Friend WithEvents lbl047 As System.Windows.Forms.Label
    Friend WithEvents lbl029 As System.Windows.Forms.Label
    Friend WithEvents lbl103 As System.Windows.Forms.Label
    Friend WithEvents lbl102 As System.Windows.Forms.Label
    Friend WithEvents lbl101 As System.Windows.Forms.Label
    Friend WithEvents lbl100 As System.Windows.Forms.Label
    Friend WithEvents lbl099 As System.Windows.Forms.Label
    Friend WithEvents lbl098 As System.Windows.Forms.Label
    Friend WithEvents lbl097 As System.Windows.Forms.Label
    Friend WithEvents lbl095 As System.Windows.Forms.Label
    Friend WithEvents lbl094 As System.Windows.Forms.Label
    Friend WithEvents lbl093 As System.Windows.Forms.Label
    Friend WithEvents lbl092 As System.Windows.Forms.Label
    Friend WithEvents lbl091 As System.Windows.Forms.Label
    Friend WithEvents lbl090 As System.Windows.Forms.Label
    Friend WithEvents lbl089 As System.Windows.Forms.Label
    Friend WithEvents lblActinoid As System.Windows.Forms.Label
    Friend WithEvents lbl071 As System.Windows.Forms.Label
    Friend WithEvents lbl070 As System.Windows.Forms.Label
    Friend WithEvents lbl069 As System.Windows.Forms.Label
    Friend WithEvents lbl068 As System.Windows.Forms.Label
    Friend WithEvents lbl067 As System.Windows.Forms.Label
    Friend WithEvents lbl066 As System.Windows.Forms.Label
    Friend WithEvents lbl065 As System.Windows.Forms.Label
    Friend WithEvents lbl063 As System.Windows.Forms.Label
    Friend WithEvents lbl062 As System.Windows.Forms.Label
    Friend WithEvents lbl061 As System.Windows.Forms.Label
    Friend WithEvents lbl060 As System.Windows.Forms.Label
    Friend WithEvents lbl059 As System.Windows.Forms.Label
    Friend WithEvents lbl058 As System.Windows.Forms.Label
    Friend WithEvents lbl057 As System.Windows.Forms.Label
    Friend WithEvents lblLantanoid As System.Windows.Forms.Label
    Friend WithEvents lbl110 As System.Windows.Forms.Label
    Friend WithEvents lbl109 As System.Windows.Forms.Label
    Friend WithEvents lbl108 As System.Windows.Forms.Label
    Friend WithEvents lbl107 As System.Windows.Forms.Label
    Friend WithEvents lbl106 As System.Windows.Forms.Label
    Friend WithEvents lbl105 As System.Windows.Forms.Label
    Friend WithEvents lbl104 As System.Windows.Forms.Label
    Friend WithEvents lblAc As System.Windows.Forms.Label
    Friend WithEvents lbl088 As System.Windows.Forms.Label
    Friend WithEvents lbl087 As System.Windows.Forms.Label
    Friend WithEvents lbl086 As System.Windows.Forms.Label
    Friend WithEvents lbl085 As System.Windows.Forms.Label
    Friend WithEvents lbl084 As System.Windows.Forms.Label
    Friend WithEvents lbl083 As System.Windows.Forms.Label
    Friend WithEvents lbl082 As System.Windows.Forms.Label
    Friend WithEvents lbl081 As System.Windows.Forms.Label
    Friend WithEvents lbl080 As System.Windows.Forms.Label
    Friend WithEvents lbl078 As System.Windows.Forms.Label
    Friend WithEvents lbl077 As System.Windows.Forms.Label
    Friend WithEvents lbl076 As System.Windows.Forms.Label
    Friend WithEvents lbl075 As System.Windows.Forms.Label
    Friend WithEvents lbl074 As System.Windows.Forms.Label
    Friend WithEvents lbl073 As System.Windows.Forms.Label
    Friend WithEvents lbl072 As System.Windows.Forms.Label
    Friend WithEvents lblLa As System.Windows.Forms.Label
    Friend WithEvents lbl056 As System.Windows.Forms.Label
    Friend WithEvents lbl055 As System.Windows.Forms.Label
    Friend WithEvents lbl054 As System.Windows.Forms.Label
    Friend WithEvents lbl053 As System.Windows.Forms.Label
    Friend WithEvents lbl052 As System.Windows.Forms.Label
    Friend WithEvents lbl051 As System.Windows.Forms.Label
    Friend WithEvents lbl050 As System.Windows.Forms.Label
    Friend WithEvents lbl049 As System.Windows.Forms.Label
    Friend WithEvents lbl048 As System.Windows.Forms.Label
    Friend WithEvents lbl046 As System.Windows.Forms.Label
    Friend WithEvents lbl045 As System.Windows.Forms.Label
    Friend WithEvents lbl044 As System.Windows.Forms.Label
    Friend WithEvents lbl043 As System.Windows.Forms.Label
    Friend WithEvents lbl042 As System.Windows.Forms.Label
    Friend WithEvents lbl041 As System.Windows.Forms.Label
    Friend WithEvents lbl040 As System.Windows.Forms.Label
    Friend WithEvents lbl039 As System.Windows.Forms.Label
    Friend WithEvents lbl038 As System.Windows.Forms.Label
    Friend WithEvents lbl037 As System.Windows.Forms.Label
    Friend WithEvents lbl036 As System.Windows.Forms.Label
    Friend WithEvents lbl035 As System.Windows.Forms.Label
    Friend WithEvents lbl034 As System.Windows.Forms.Label
    Friend WithEvents lbl033 As System.Windows.Forms.Label
    Friend WithEvents lbl032 As System.Windows.Forms.Label
    Friend WithEvents lbl031 As System.Windows.Forms.Label
    Friend WithEvents lbl030 As System.Windows.Forms.Label
    Friend WithEvents lbl028 As System.Windows.Forms.Label
    Friend WithEvents lbl027 As System.Windows.Forms.Label
    Friend WithEvents lbl026 As System.Windows.Forms.Label
    Friend WithEvents lbl025 As System.Windows.Forms.Label
    Friend WithEvents lbl024 As System.Windows.Forms.Label
    Friend WithEvents lbl023 As System.Windows.Forms.Label
    Friend WithEvents lbl022 As System.Windows.Forms.Label
    Friend WithEvents lbl021 As System.Windows.Forms.Label
    Friend WithEvents lbl020 As System.Windows.Forms.Label
    Friend WithEvents lbl019 As System.Windows.Forms.Label
    Friend WithEvents lbl018 As System.Windows.Forms.Label
    Friend WithEvents lbl017 As System.Windows.Forms.Label
    Friend WithEvents lbl016 As System.Windows.Forms.Label
    Friend WithEvents lbl015 As System.Windows.Forms.Label
    Friend WithEvents lbl014 As System.Windows.Forms.Label
    Friend WithEvents lbl013 As System.Windows.Forms.Label
    Friend WithEvents lbl012 As System.Windows.Forms.Label
    Friend WithEvents lbl011 As System.Windows.Forms.Label
    Friend WithEvents lbl010 As System.Windows.Forms.Label
    Friend WithEvents lbl009 As System.Windows.Forms.Label
    Friend WithEvents lbl008 As System.Windows.Forms.Label
    Friend WithEvents lbl007 As System.Windows.Forms.Label
    Friend WithEvents lbl006 As System.Windows.Forms.Label
    Friend WithEvents lbl005 As System.Windows.Forms.Label
    Friend WithEvents lbl004 As System.Windows.Forms.Label
    Friend WithEvents lbl003 As System.Windows.Forms.Label
    Friend WithEvents lbl002 As System.Windows.Forms.Label
    Friend WithEvents lbl001 As System.Windows.Forms.Label
    Friend WithEvents lbl0 As System.Windows.Forms.Label
    Friend WithEvents lbl7B As System.Windows.Forms.Label
    Friend WithEvents lbl6B As System.Windows.Forms.Label
    Friend WithEvents lbl5B As System.Windows.Forms.Label
    Friend WithEvents lbl4B As System.Windows.Forms.Label
    Friend WithEvents lbl3B As System.Windows.Forms.Label
    Friend WithEvents lbl2B As System.Windows.Forms.Label
    Friend WithEvents lbl1B As System.Windows.Forms.Label
    Friend WithEvents lbl8A As System.Windows.Forms.Label
    Friend WithEvents lbl7A As System.Windows.Forms.Label
    Friend WithEvents lbl6A As System.Windows.Forms.Label
    Friend WithEvents lbl5A As System.Windows.Forms.Label
    Friend WithEvents lbl4A As System.Windows.Forms.Label
    Friend WithEvents lbl3A As System.Windows.Forms.Label
    Friend WithEvents lbl2A As System.Windows.Forms.Label
    Friend WithEvents lbl1A As System.Windows.Forms.Label

End Class
