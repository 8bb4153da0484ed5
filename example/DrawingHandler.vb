' The example site's drawing handler (registered as Drawing.axd in web.config). POST an assembly
' drawing as JSON (an AssemblyDrawing's ObjectGraph, the assembly and its items inside) and get,
' by the query parameter "get":
'   pdf        the drawing PDF (DrawingHelper.GenerateDrawingPDF_Assembly)
'   item       a PNG picture of item number "item" (0-based; DrawingHelper.GetImage_AssemblyItem),
'              at "scale" (default 1) with markup
'   thumbnail  a JPEG thumbnail of item number "item", at most "height" pixels high (default 150;
'              DrawingHelper.CreateThumbnail)
' and, with no body, get=sheet&configuration=<id>: the older drawing sheet (PNG, 11 x 8.5 in at
' 200 px/in) of a saved thermowell design configuration and its matching sensor, composed with the
' AppHelper sheet parts (the info boxes, the drawing number, the sensor and well pictures).
' The drawing code maps "~/" template paths, so it runs only inside a site like this one.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports Neodynamic.WebControls.ImageDraw
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Auditing

Public Class DrawingHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim q = context.Request.QueryString
        If q("get") = "sheet" Then
            AnswerImage(context, GetSheet(q("configuration")), ImageFormat.Png, "image/png")
            Return
        End If
        Dim dwg As New AssemblyDrawing()
        Using reader As New StreamReader(context.Request.InputStream)
            dwg.FillFromObjectGraph(JObject.Parse(reader.ReadToEnd()))
        End Using
        Dim itemIndex As Integer = If(String.IsNullOrEmpty(q("item")), 0, Integer.Parse(q("item"), CultureInfo.InvariantCulture))

        Select Case q("get")
            Case "pdf"
                Dim pdf = DrawingHelper.GenerateDrawingPDF_Assembly(dwg, False, New ActionResult(), New GenericObject("example", "Example User"))
                Using ms As New MemoryStream()
                    pdf.Save(ms, False)
                    Answer(context, "application/pdf", ms.ToArray())
                End Using

            Case "item"
                Dim scale As Double = If(String.IsNullOrEmpty(q("scale")), 1.0, Double.Parse(q("scale"), CultureInfo.InvariantCulture))
                Dim result As New ActionResult()
                Dim img As Image = DrawingHelper.GetImage_AssemblyItem(scale, CType(dwg.Assembly.Items(itemIndex), AssemblyItem), dwg.Assembly.DisplaySettings, True,
                                                                        ImageFormat.Png, RotateFlipType.RotateNoneFlipNone, result, "example")
                If img Is Nothing Then
                    Fail(context, result)
                Else
                    AnswerImage(context, img, ImageFormat.Png, "image/png")
                End If

            Case "thumbnail"
                Dim height As Integer = If(String.IsNullOrEmpty(q("height")), 150, Integer.Parse(q("height"), CultureInfo.InvariantCulture))
                Dim result As ActionResult = DrawingHelper.CreateThumbnail(dwg.Assembly.Items(itemIndex), height, "example")
                Dim entry = result.Entries.Find(Function(e) e.Data IsNot Nothing AndAlso e.Data.Count > 0)
                If entry Is Nothing Then
                    Fail(context, result)
                Else
                    AnswerImage(context, CType(entry.Data(0), Image), ImageFormat.Jpeg, "image/jpeg")
                End If

            Case Else
                context.Response.StatusCode = 400
                context.Response.ContentType = "text/plain"
                context.Response.Write("get must be pdf, item or thumbnail")
        End Select
    End Sub

    ' The older sheet: info boxes stacked up from the bottom left, the drawing number top right,
    ' the sensor above the well on the right, the well lined up under the sensor's stem.
    Private Shared Function GetSheet(configurationId As String) As Image
        Dim tw As ThermowellDesignConfiguration = New CommonDB().GetThermowellDesignConfiguration(configurationId)
        If tw Is Nothing Then Throw New HttpException(404, "No thermowell design configuration " & configurationId)
        Dim sensor As ProbeConfiguration = tw.MatchingSensorConfiguration
        Const ratio As Integer = 1, dpi As Integer = 200, border As Integer = 2, font As String = "Arial"
        Dim sheet As New ImageDraw()
        sheet.Canvas.AutoSize = False
        sheet.Canvas.Width = 11 * dpi
        sheet.Canvas.Height = CInt(8.5 * dpi)

        Dim boxWidth, boxHeight As Integer
        Dim bottomY As Integer = sheet.Canvas.Height - 25
        AppHelper.GenerateDrawingInfoBox(sheet, tw.CurrentDrawing, dpi, ratio, boxWidth, boxHeight, border, Color.Black, Color.LightGray, font, 25, bottomY)
        bottomY -= boxHeight
        boxHeight = 0
        AppHelper.GenerateThermowellInfoBox(sheet, tw.CurrentDrawing, dpi, ratio, boxWidth, boxHeight, border, Color.Black, Color.LightGray, font, 25, bottomY, tw)
        bottomY -= boxHeight
        boxHeight = 0
        AppHelper.GenerateSensorInfoBox(sheet, tw.CurrentDrawing, dpi, ratio, boxWidth, boxHeight, border, Color.Black, Color.LightGray, font, 25, bottomY, sensor, sensor.Length)
        AppHelper.GenerateDrawingNumberBox(sheet, tw.CurrentDrawing, ratio, border, Color.Black, font, sheet.Canvas.Width - 25, 25)

        Dim left As Integer = boxWidth + 50, right As Integer = sheet.Canvas.Width - 25, middle As Integer = sheet.Canvas.Height \ 2
        Dim stemLeftEndX As Integer
        AppHelper.GenerateSensorImage(sheet, ratio, left, right, 125, middle, stemLeftEndX, -1, sensor,
                                      tw.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged, tw.Thread.ThreadType = ThreadProperties.ThreadTypes.MT)
        AppHelper.GenerateWellImage(sheet, ratio, left, right, middle, sheet.Canvas.Height - 25, stemLeftEndX, -1, tw)

        Dim ms As New MemoryStream()
        sheet.Save(ms)
        Return Image.FromStream(ms)
    End Function

    Private Shared Sub AnswerImage(context As HttpContext, img As Image, format As ImageFormat, contentType As String)
        Using ms As New MemoryStream()
            img.Save(ms, format)
            Answer(context, contentType, ms.ToArray())
        End Using
    End Sub

    Private Shared Sub Answer(context As HttpContext, contentType As String, data As Byte())
        context.Response.ContentType = contentType
        context.Response.BinaryWrite(data)
    End Sub

    ' No picture came out: the result's messages, as the library recorded them.
    Private Shared Sub Fail(context As HttpContext, result As ActionResult)
        context.Response.StatusCode = 500
        context.Response.ContentType = "text/plain"
        context.Response.Write("No image: " & result.Entries.ToStringList("Message"))
    End Sub

End Class
