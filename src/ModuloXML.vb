Imports System.Xml
Imports System.Drawing.Drawing2D

Module ModuloXML

    Public IPImpressora As String
    Public PortaImpressora As Integer
    Public IsEnviarPrinter As Integer
    Public xEncoding As Integer
    Public xFindStringa As String
    Public xLenghtFind As Integer
    Public xIscancelaEspaco As Integer
    Public vSerialPort As String
    Public vSpeedSerial As Integer
    Public ImpressoraEpson01 As String
    Public ImpressoraEpson02 As String
    Public ImpressoraEpson03 As String
    Public ImpressoraEpson04 As String
    Public vSequencial As Integer
    Public PastaImagens As String
    Public xRotateIMG As Double
    Public xAsseX As Double
    Public xAsseY As Double
    Public xWidth As Double
    Public xHeight As Double
    Public xAligImgH As Double
    Public xAligImgV As Double
    Public xStretchHorz As Boolean
    Public xStretchVert As Boolean
    Public xTileHorz As Boolean
    Public xTileVert As Boolean
    Public xRotateIMGB As Double
    Public xAsseXB As Double
    Public xAsseYB As Double
    Public xWidthB As Double
    Public xHeightB As Double
    Public xAligImgHB As Double
    Public xAligImgVB As Double
    Public xStretchHorzB As Boolean
    Public xStretchVertB As Boolean
    Public xTileHorzB As Boolean
    Public xTileVertB As Boolean
    Public xPapelImpressora As String
    Public vLinha01 As String  'Linha de configuração na napa InfoWeb
    Public vLinha02 As String  'Linha de configuração na napa InfoWeb
    Public vLinha03 As String  'Linha de configuração na napa InfoWeb
    Public vIPLeitor As String
    Public vPortaLeitor As Integer

    ''' <summary>
    ''' Scales an image from a stream while keeping its aspect ratio. A tall or square image wider
    ''' than maxWidth is narrowed to maxWidth. A wide image taller than maxHeight is shortened to
    ''' maxHeight. Any other image keeps its size. The caller owns the returned bitmap.
    ''' </summary>
    Public Function ResizeImage(streamImage As System.IO.Stream, maxWidth As Integer, maxHeight As Integer) As Bitmap
        ' Defina uma variável do tipo Bitmap com a imagem - BM
        Dim objImageOriginal As Bitmap

        ' Carregue a variável com a imagem original
        objImageOriginal = New Bitmap(streamImage)

        'Largura
        Dim Width As Integer

        'Altura
        Dim Height As Integer

        ' Calcule uma variável para controlar o percentual dentro da regra de 3 (utilizada para trabalhar com a altura e largura no calculo) chamada percent
        Width = objImageOriginal.Width
        Height = objImageOriginal.Height
        ' percent is width over height, so 1 or less means tall or square. Example: 800x1000 with
        ' maxWidth 400 gives 0.8, so width 400 and height 500; in that branch only the width is
        ' bounded. 1000x800 with maxHeight 400 gives 1.25, so height 400 and width 500.
        Dim percent As Double = objImageOriginal.Width / objImageOriginal.Height

        ' Verifica se os valores da largura e altura são maiores do que os suportados pelo banco
        ' Se a altura for menor ou igual a 100 e ao mesmo tempo o percentual for menor ou igual a um (que quer dizer que a figura não é maior que sua altura)
        If percent <= 1 And objImageOriginal.Width > maxWidth Then
            ' Atribui á largura o máximo possível (que no caso é 100 na regra de negócios)
            Width = maxWidth

            ' Calcula a largura em relação a altura
            Height = CInt(Width / percent)
        Else

            ' Se a largura for maior que 100
            If percent > 1 And objImageOriginal.Height > maxHeight Then

                ' Atribui á Altura o máximo possível (que no caso é 100 na regra de negócio)
                Height = maxHeight

                ' Calcula a altura em relação a largura
                Width = CInt(Height * percent)
            End If
        End If

        ' Cria uma Bitmap com o padrão de altura e largura determinado
        Dim objBitmap As New Bitmap(objImageOriginal, Width, Height)

        ' Cria um objeto Graphics e carrega na variável, utilizando o método FromImage com o parâmetro da variável anterior  (BM2)
        Dim objGraphics As Graphics
        ' The image is drawn again onto the new bitmap so that the interpolation mode set below
        ' applies. The original is disposed only after this drawing.
        objGraphics = Graphics.FromImage(objBitmap)

        ' Captura o objeto de interpolação do GráficoS
        objGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear

        ' Realiza o desenho da imagem de origem de acordo com os parâmetros dimensionados de altura e largura
        objGraphics.DrawImage(objImageOriginal, 0, 0, objBitmap.Width, objBitmap.Height)
        objGraphics.Dispose()

        ' Descarta a variável do objeto bitmap da memória (DISPOSE)
        objImageOriginal.Dispose()

        ' Retorna o objeto para o sender efetedor 
        Return objBitmap
    End Function

    ''' <summary>
    ''' Scales to an exact height and keeps the proportions. Example: 300x600 with NewHeight 200
    ''' gives a ratio of 3 and a 100x200 bitmap. Img is not disposed, so the caller keeps ownership.
    ''' </summary>
    Public Function ResizeByHeight(ByVal Img As Image, ByVal NewHeight As Integer) As Bitmap
        Dim ImgHeightPercent As Single = CSng(Img.Height) / CSng(NewHeight)
        Dim Temp As New Bitmap(CInt(Img.Width / ImgHeightPercent), NewHeight)
        Dim TGraphic As Graphics = Graphics.FromImage(Temp)

        TGraphic.InterpolationMode = InterpolationMode.HighQualityBicubic
        TGraphic.DrawImage(Img, 0, 0, Temp.Width, Temp.Height)
        TGraphic.Dispose()

        Return Temp
    End Function

    Public Function ResizeImageH(streamImage As System.IO.Stream, maxWidth As Integer, maxHeight As Integer) As Bitmap
        ' Defina uma variável do tipo Bitmap com a imagem - BM
        Dim objImageOriginal As Bitmap

        ' Carregue a variável com a imagem original
        objImageOriginal = New Bitmap(streamImage)

        'Largura
        Dim Width As Integer

        'Altura
        Dim Height As Integer

        ' Calcule uma variável para controlar o percentual dentro da regra de 3 (utilizada para trabalhar com a altura e largura no calculo) chamada percent
        Width = objImageOriginal.Width
        Height = objImageOriginal.Height
        ' percent is height over width, the inverse of ResizeImage, so 1 or less means wide or
        ' square. An image within both limits keeps its size.
        Dim percent As Double = objImageOriginal.Height / objImageOriginal.Width

        ' Verifica se os valores da largura e altura são maiores do que os suportados pelo banco
        ' Se a altura for menor ou igual a 100 e ao mesmo tempo o percentual for menor ou igual a um (que quer dizer que a figura não é maior que sua altura)
        If percent <= 1 And objImageOriginal.Height > maxHeight Then
            ' Atribui á largura o máximo possível (que no caso é 100 na regra de negócios)
            Height = maxHeight

            ' Calcula a largura em relação a altura
            Width = CInt(Height / percent)
        Else

            ' Se a largura for maior que 100
            If percent > 1 And objImageOriginal.Width > maxWidth Then

                ' Atribui á Altura o máximo possível (que no caso é 100 na regra de negócio)
                Width = maxWidth

                ' Calcula a altura em relação a largura
                Height = CInt(Width * percent)
            End If
        End If

        ' Cria uma Bitmap com o padrão de altura e largura determinado
        Dim objBitmap As New Bitmap(objImageOriginal, Width, Height)

        ' Cria um objeto Graphics e carrega na variável, utilizando o método FromImage com o parâmetro da variável anterior  (BM2)
        Dim objGraphics As Graphics
        objGraphics = Graphics.FromImage(objBitmap)

        ' Captura o objeto de interpolação do GráficoS
        objGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear

        ' Realiza o desenho da imagem de origem de acordo com os parâmetros dimensionados de altura e largura
        objGraphics.DrawImage(objImageOriginal, 0, 0, objBitmap.Width, objBitmap.Height)
        objGraphics.Dispose()

        ' Descarta a variável do objeto bitmap da memória (DISPOSE)
        objImageOriginal.Dispose()

        ' Retorna o objeto para o sender efetedor 
        Return objBitmap
    End Function

    ''' <summary>
    ''' Adds a key to a table in Configuracao.xml, creating the table if needed. Returns False on
    ''' any error, including a missing file.
    ''' </summary>
    Public Function ScriveStr(ByVal eptTabella As String, ByVal eptChiave As String, ByVal eptValore As Object, Optional ByVal eptType As String = "System.String") As Boolean
        Dim XXML As New DataSet()
        Try
            XXML.ReadXml(Application.StartupPath & "\Configuracao.xml")
            XXML.DataSetName = "Configuracao"
            ' LeggeTabella reads the file again on its own, so this check reflects the file on
            ' disk, not XXML.
            If LeggeTabella(eptTabella) = False Then
                XXML.Tables.Add(eptTabella)
                ' A new table gets one column and one row; settings always live in row 0.
                XXML.Tables(eptTabella).Columns.Add(eptChiave, Type.GetType(eptType)).DefaultValue = eptValore
                XXML.Tables(eptTabella).Rows.Add(eptValore)
                XXML.WriteXml(Application.StartupPath & "\Configuracao.xml")
                XXML.Clear()
                XXML = Nothing
                Return True
            Else
                ' If the column already exists, Columns.Add throws and False is returned, so
                ' existing keys are changed through SalvaImp.
                XXML.Tables(eptTabella).Columns.Add(eptChiave, Type.GetType(eptType)).DefaultValue = eptValore
                XXML.Tables(eptTabella).Rows(0)(eptChiave) = eptValore
                XXML.WriteXml(Application.StartupPath & "\Configuracao.xml")
                XXML.Clear()
                XXML = Nothing
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the value in row 0, or the text "?!?" when the file, table or column cannot be read,
    ''' so callers must test for that text. A missing file is first created empty.
    ''' </summary>
    Public Function LeggeStr(ByVal eptTabella As String, eptchiave As String) As Object
        On Error GoTo L0
        Dim eptValore As Object
        Dim XXML As New DataSet("Configuracao")
        If Not IO.File.Exists(Application.StartupPath & "\Configuracao.xml") Then
            CreateFile()
        End If
        ' The file is written without a schema, so columns are inferred on read and values come
        ' back as strings whatever type ScriveStr used.
        XXML.ReadXml(Application.StartupPath & "\Configuracao.xml")
        eptValore = XXML.Tables(eptTabella).Rows(0)(eptchiave)
        XXML.Clear()
        XXML = Nothing
L0:
        If Err.Number <> 0 Then
            'Errore rilevato
            Return "?!?"
        End If
        Return eptValore
    End Function

    ''' <summary>
    ''' Changes an existing key only. A missing file, table, column or row returns False and writes
    ''' nothing.
    ''' </summary>
    Public Function SalvaImp(ByVal eptTabella As String, ByVal eptChiave As String, ByVal eptValore As Object) As Boolean
        'eptValore: eptValore da impostare
        Dim XXML As New DataSet()
        On Error GoTo L0
        XXML.ReadXml(Application.StartupPath & "\Configuracao.xml")
        XXML.DataSetName = "Configuracao"
        XXML.Tables(eptTabella).Rows(0)(eptChiave) = eptValore
        XXML.WriteXml(Application.StartupPath & "\Configuracao.xml")
        XXML.Clear()
        XXML = Nothing
        Return True
L0:
        If Err.Number <> 0 Then
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes an empty DataSet and replaces any existing file, so it is only called when the file
    ''' is missing. The root gets the name Configuracao on the next write that sets DataSetName.
    ''' </summary>
    Public Function CreateFile() As Boolean
        Try
            Dim xrr As New DataSet()
            xrr.WriteXml(Application.StartupPath & "\Configuracao.xml")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only if the file has a table with this name. For a missing table Tables(name) is
    ''' Nothing, reading TableName fails and the handler returns False.
    ''' </summary>
    Public Function LeggeTabella(ByVal eptTabella As String) As Boolean
        'Legge se esiste, la tabella determinata dal parametro ePtstrTabella
        Dim Xml As New DataSet()
        Dim nomeTabella As String
        On Error GoTo L0
        If Not IO.File.Exists(Application.StartupPath & "\Configuracao.xml") Then
            CreateFile()
        End If
        Xml.ReadXml(Application.StartupPath & "\Configuracao.xml")
        Xml.DataSetName = "Configuracao"
        nomeTabella = Xml.Tables(eptTabella).TableName
        Return True
L0:
        If Err.Number <> 0 Then
            'Errore rilevato
            Return False
        End If
    End Function

End Module
