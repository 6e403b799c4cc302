' Builds a verification image holding a random code and checks a typed answer against a code. All
' settings and results live in Shared fields, so values set through the write-only properties
' carry over to every later call. CreateImg clamps the settings, gets a string from GetRandomCode
' and draws it on a bitmap with a gradient and border. It stores the code and the image for Code
' and Img, which hold results only after CreateImg has run. GetVerity compares two strings and
' ignores case when VerityMode is 0.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports System.IO

Namespace ESWeb10
Public Class ESImgCode
#Region " 变量定义 "
    '默认字体大小
    Const miFontSize As Integer = 12
    ''' <summary>
    ''' Pixels of width per character when no width is set, so 4 characters give 48 pixels.
    ''' </summary>
    Const miConstWidthDegree As Integer = 12
    Const miConstHeight As Integer = 20
    '字符个数
    Private Shared miCharNum As Integer = 4
    '字符类型
    Private Shared miCharMode As Integer = 1
    '字符检查模式
    Private Shared miVerityMode As Integer = 0
    ''' <summary>
    ''' Holds the code from the latest CreateImg call and is replaced on each call.
    ''' </summary>
    Private Shared msCode As String
    Private Shared mImg As System.Drawing.Image
    '画图的字体
    Private Shared msFont As String = "Arial"
    Private Shared miWidth As Integer = 0
    Private Shared miHeight As Integer = miConstHeight
    Private Shared miErrNumber As Integer
    Private Shared msErrDescription As String
#End Region
#Region " 属性定义 "
    Public Shared WriteOnly Property CharNum() As Integer
        Set(ByVal Value As Integer)
            miCharNum = Value
        End Set

    End Property
    Public Shared WriteOnly Property CharMode() As Integer
        Set(ByVal Value As Integer)
            miCharMode = Value
        End Set
    End Property
    Public Shared WriteOnly Property VerityMode() As Integer
        Set(ByVal Value As Integer)
            miVerityMode = Value
        End Set
    End Property
    Public Shared WriteOnly Property Font() As String
        Set(ByVal Value As String)
            msFont = Value
        End Set
    End Property
    Public Shared WriteOnly Property ImgWidth() As Integer
        Set(ByVal Value As Integer)
            miWidth = Value
        End Set
    End Property
    Public Shared WriteOnly Property ImgHeight() As Integer
        Set(ByVal Value As Integer)
            miHeight = Value
        End Set
    End Property

    Public Shared ReadOnly Property Code() As String
        Get
            Return msCode
        End Get
    End Property
    Public Shared ReadOnly Property Img() As System.Drawing.Image
        Get
            Return mImg
        End Get
    End Property
    Public Shared ReadOnly Property ErrNumber() As Integer
        Get
            Return miErrNumber
        End Get
    End Property
    Public Shared ReadOnly Property ErrDescription() As String
        Get
            Return msErrDescription
        End Get
    End Property
#End Region
#Region " 函数定义 "
    Public Shared Function CreateImg() As Boolean
        Dim g As Graphics
        Dim bmp As Bitmap
        Dim lineBrush As LinearGradientBrush
        Dim ftWord As Font
        Dim vfImg As System.Drawing.Image
        '初始化
        If miCharNum < 2 Or miCharNum > 8 Then miCharNum = 4
        msCode = GetRandomCode()
        ' Once computed, the width stays in the shared field, so a later call with a different
        ' CharNum keeps the old width unless ImgWidth is set to zero or below.
        If miWidth <= 0 Then
            miWidth = Math.Ceiling(miCharNum * miConstWidthDegree)
        End If
        If miHeight <= 0 Then
            miHeight = miConstHeight
        End If

        '创建图片
        bmp = New Bitmap(miWidth, miHeight)
        g = Graphics.FromImage(bmp)
        Try
            g.Clear(System.Drawing.Color.White)
            ftWord = New Font(msFont, miFontSize)
            Dim rect As New Rectangle(0, 0, bmp.Width, bmp.Width)
            lineBrush = New LinearGradientBrush(rect, System.Drawing.Color.Blue, System.Drawing.Color.Purple, 1.2F, True)
            ' Text starts 2 pixels in from the top-left corner, inside the border drawn next.
            g.DrawString(msCode, ftWord, lineBrush, 2, 2)
            Dim pnBorder As New Pen(System.Drawing.Color.SaddleBrown)
            g.DrawRectangle(pnBorder, 0, 0, bmp.Width - 1, bmp.Height - 1)
            pnBorder.Dispose()
            lineBrush.Dispose()
            ftWord.Dispose()

            Dim streamer As MemoryStream
            streamer = New MemoryStream
            ' Saving to GIF and reloading from the stream gives an image separate from bmp, which
            ' is disposed below while Img stays usable; Image.FromStream needs its stream to stay
            ' open for the image's lifetime.
            bmp.Save(streamer, System.Drawing.Imaging.ImageFormat.Gif)
            vfImg = System.Drawing.Image.FromStream(streamer)
            streamer = Nothing
            g.DrawImage(vfImg, 2, 2, miWidth, miHeight)
            mImg = vfImg
        Catch ex As Exception
            ' A success path does not clear these values, so read them only after a False result.
            miErrNumber = -2
            msErrDescription = ex.Message
            g.Dispose()
            bmp.Dispose()
            Return False
        End Try
        g.Dispose()
        bmp.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Each character takes 4 random bytes as an unsigned 32-bit value modulo the alphabet length;
    ''' with digits, a value of 25 gives index 5, the character "5".
    ''' </summary>
    Private Shared Function GetRandomCode() As String
        Dim i As Integer
        Dim sResult As String
        sResult = ""
        Dim objRd As RNGCryptoServiceProvider
        objRd = New RNGCryptoServiceProvider
        Dim bytes(3) As Byte

        Dim sInChar As String
        sInChar = ""
        i = 0
        If miCharMode.Equals(1) Then
            sInChar = "0123456789"
        ElseIf miCharMode.Equals(2) Then
            ' Mode 2 uses 46 letters that leave out l, o, x, I, O and X, and any mode other than 1
            ' or 2 uses all 56 characters.
            sInChar = "abcdefghijkmnpqrstuvwyzABCDEFGHJKLMNPQRSTUVWYZ"
        Else
            sInChar = "0123456789abcdefghijkmnpqrstuvwyzABCDEFGHJKLMNPQRSTUVWYZ"
        End If
        For i = 1 To miCharNum
            objRd.GetBytes(bytes)
            sResult = sResult + sInChar.Substring(CInt(BitConverter.ToUInt32(bytes, 0) Mod CUInt(sInChar.Length)), 1)
        Next
        Return sResult
    End Function

    Public Shared Function GetVerity(ByVal vfcode As String, ByVal imgcode As String) As Boolean
        ' Mode 0 uppercases both strings so "a7b" matches "A7B"; any other mode needs an exact
        ' match, and a Nothing argument raises an exception.
        If miVerityMode.Equals(0) Then
            imgcode = imgcode.ToUpper()
            vfcode = vfcode.ToUpper()
        End If
        If vfcode.Equals(imgcode) Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class
End Namespace
