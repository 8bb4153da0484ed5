' Renders one assembly item, which must be a thermowell, protection tube or standard sensor, into
' a System.Drawing image. The matching per-type routine draws the item, and its output becomes one
' element on a canvas sized to that element plus padding. The canvas is saved in the requested
' format, read back, rotated or flipped, and shrunk when it exceeds the given limits. Failures add
' an error entry to the caller's result, are logged through CommonDB, and return Nothing.
' Rendering only happens when the result passed in already has Success status.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports LANDAVEL.Apps.Common.Core.Conflicts
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Enclosures
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.NozzleTypes
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Racks
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Renderers
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Seals
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.SensorSupport
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Trimming
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Wiring
Imports LANDAVEL.Apps.Common.Core.Engineering.Drawings
Imports LANDAVEL.Apps.Common.Core.Engineering.Drawings.Elements
Imports LANDAVEL.Apps.Common.Core.Engineering.Drawings.Parts
Imports LANDAVEL.Apps.Common.Core.ISA5_1
Imports LANDAVEL.Apps.Common.Core.NCR.Drawing
Imports LANDAVEL.Apps.Common.Model
Imports LANDAVEL.Apps.DAL
Imports Neodynamic.SDK.Web
Imports Neodynamic.WebControls.ImageDraw
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Auditing

Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper
#Region " Methods "

    ''' <summary>
    ''' Returns the finished image, or Nothing on every failure path. The ByRef result is only
    ''' appended to, never replaced or reset.
    ''' </summary>
    Public Shared Function GetImage_AssemblyItem(ByVal scaleFactor As Double, ByVal assemblyItm As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.AssemblyItem, ByVal displaySettings As DisplaySettings, ByVal includeMarkup As Boolean,
                                                 ByVal imageFormat As System.Drawing.Imaging.ImageFormat, ByVal resizeHeight As Double, ByVal resizeWidth As Double, ByVal rotateFlip As RotateFlipType,
                                                 ByVal padding As Neodynamic.WebControls.ImageDraw.Padding, ByRef result As Shenker.Library.Auditing.ActionResult, ByVal userId As String) As System.Drawing.Image
        Try

            ' PNG gets a transparent background and every other format gets white.
            Dim imgDraw As ImageDraw = LANDAVEL.Apps.Common.Core.Engineering.DrawingHelper.GetImageDraw(If(imageFormat.Equals(ImageFormat.Png), Color.Transparent, Color.White))
            Dim element As DrawingImageElement = Nothing
            ' Matches the exact runtime type only. Any other type, including a subclass of these,
            ' leaves element Nothing, so an error entry is added and Nothing is returned.
            Select Case assemblyItm.[GetType]
                ' Each branch gives the type's drawing routine a fresh empty list, so no elements
                ' are shared between calls.
                Case GetType(Thermowell)
                    element = LANDAVEL.Apps.Common.Core.Engineering.DrawingHelper.CreateImageElement(imgDraw, "Thermowell", LANDAVEL.Apps.Common.Core.Engineering.DrawingHelper.GetImage_Thermowell(scaleFactor, CType(assemblyItm, Thermowell), displaySettings, includeMarkup, New List(Of DrawingImageElement)))

                Case GetType(ProtectionTube)
                    element = LANDAVEL.Apps.Common.Core.Engineering.DrawingHelper.CreateImageElement(imgDraw, "ProtectionTube", LANDAVEL.Apps.Common.Core.Engineering.DrawingHelper.GetImage_ProtectionTube(scaleFactor, CType(assemblyItm, ProtectionTube), displaySettings, includeMarkup, New List(Of DrawingImageElement)))

                Case GetType(StandardSensor)
                    element = LANDAVEL.Apps.Common.Core.Engineering.DrawingHelper.CreateImageElement(imgDraw, "Sensor", LANDAVEL.Apps.Common.Core.Engineering.DrawingHelper.GetImage_Sensor(scaleFactor, CType(assemblyItm, StandardSensor), displaySettings, includeMarkup, 0, New List(Of DrawingImageElement), 0))
            End Select

            ' If the incoming status is not Success, nothing is drawn, no entry is added, and the
            ' method falls through to return Nothing.
            If result.Status = IActionResultItem.ActionStatus.Success Then
                If element IsNot Nothing Then
                    '   drawing element is ok, so let's add it to our image draw! ;-)
                    element.X = padding.Left
                    element.Y = padding.Top

                    imgDraw.Canvas.Height = element.Height + padding.Top + padding.Bottom
                    imgDraw.Canvas.Width = element.Width + padding.Left + padding.Right

                    Dim ms As New System.IO.MemoryStream
                    ' The stream stays open because Image.FromStream needs its source stream for
                    ' the life of the returned image.
                    imgDraw.Save(ms, imageFormat)

                    Dim src As Image = Image.FromStream(ms)
                    If src IsNot Nothing Then
                        Dim imgRet = src
                        ' Rotation happens before the resize check, so the limits are compared
                        ' against the rotated size. For example, a 300x100 image turned 90 degrees
                        ' is checked as 100x300.
                        If Not rotateFlip = RotateFlipType.RotateNoneFlipNone Then imgRet.RotateFlip(rotateFlip)
                        ' A limit passes through only when it is positive and the image exceeds
                        ' it; otherwise 0 is passed for that side. For example, resizeWidth 150
                        ' against width 300 gives 150, while resizeWidth 400 gives 0. CInt rounds
                        ' a fractional limit, so 150.6 becomes 151.
                        imgRet = ImageHelper.GetAlteredImage(CInt(If(resizeWidth > 0 And imgRet.Width > resizeWidth, resizeWidth, 0)),
                                       CInt(If(resizeHeight > 0 And imgRet.Height > resizeHeight, resizeHeight, 0)),
                                       imgRet,
                                       imageFormat,
                                       True)
                        Return imgRet
                    Else
                        ' Both error branches record an entry and log the item's object graph,
                        ' then fall through to the final Return Nothing.
                        result.Entries.Add(New ActionResultItem("ImageGenerationError", IActionResultItem.ActionStatus.Error, "img is null"))
                        CommonDB.LogError(userId, "apps.example", "LANDAVEL.Apps", "EngineeringHelper.GetImage_AssemblyItem", String.Empty, "img is null", String.Empty, assemblyItm.ObjectGraph.ToString)
                    End If
                Else
                    result.Entries.Add(New ActionResultItem("ImageGenerationError", IActionResultItem.ActionStatus.Error, "Element is null"))
                    CommonDB.LogError(userId, "apps.example", "LANDAVEL.Apps", "EngineeringHelper.GetImage_AssemblyItem", String.Empty, "Element is null", String.Empty, assemblyItm.ObjectGraph.ToString)
                End If
            End If
        Catch ex As Exception
            ' Any exception, from drawing, saving, reloading or resizing, is reported as its type
            ' name and message. The stack trace goes only to the log.
            result.Entries.Add(New ActionResultItem("ImageGenerationError", IActionResultItem.ActionStatus.Error, String.Concat(ex.[GetType].ToString, ".", ex.Message)))
            CommonDB.LogError(userId, "apps.example", "LANDAVEL.Apps", "EngineeringHelper.GetImage_AssemblyItem", String.Empty, ex.Message, ex.StackTrace, assemblyItm.ObjectGraph.ToString)
        Finally
        End Try
        Return Nothing
    End Function

#End Region
End Class
End Namespace
