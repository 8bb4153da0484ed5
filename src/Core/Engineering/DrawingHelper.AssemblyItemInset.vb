' Builds the title-block inset image for an assembly drawing, and provides helpers that render
' assembly items and inset boxes. GetImage_Assembly_Inset loads three template images scaled by
' scaleFactor and adds boxes, text, images and a line to one ImageDraw surface. It places each
' element relative to elements placed earlier and tracks the canvas size as it goes, then saves
' the surface and reloads it as an Image. CreateThumbnail renders an item through
' GetImage_AssemblyItem and shrinks it to a height limit. The label-box helpers stack boxes
' downward through a shared ByRef height counter, while the info-box helpers take fixed
' coordinates.
Imports System.Drawing
Imports Neodynamic.WebControls.ImageDraw
Imports System.Drawing.Imaging
Imports Shenker.Library.Auditing

Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies

Namespace Core.Engineering
    Partial Public NotInheritable Class DrawingHelper

#Region "AssemblyDrawing"

        ''' <summary>
        ''' Lays out the title block in a fixed order: statement, customer and drawing-number rows,
        ''' then the contact card, tolerances, project and audit sections in the bottom row.
        ''' Positions are chained from earlier elements, so reordering the steps breaks the layout.
        ''' Adjacent boxes overlap by smallPad so that their borders coincide.
        ''' </summary>
        Public Shared Function GetImage_Assembly_Inset(scaleFactor As Double, dwg As AssemblyDrawing) As Image
            Dim imgDir As String = "~/common/images/templates_new/text/"

            Dim imgSrc As String
            Dim imgStatement As Image
            Dim imgTolerances As Image
            Dim imgContactCard As Image
            Dim nidDrawing As ImageDraw

            imgSrc = imgDir & "statement.png"
            ' All three template images are scaled by the same factor, and the box sizes below are
            ' derived from their pixel sizes.
            imgStatement = GetImage(imgSrc, scaleFactor)

            imgSrc = imgDir & "tolerances.png"
            imgTolerances = GetImage(imgSrc, scaleFactor)

            imgSrc = imgDir & "contact_card.png"
            imgContactCard = GetImage(imgSrc, scaleFactor)

            nidDrawing = GetImageDraw()

            Dim canvasHeight As Integer = 0
            Dim canvasWidth As Integer = 0

            ' Each Double product is converted to Integer with banker's rounding. For example,
            ' scaleFactor 0.25 gives tinyPad 0.75 → 1, smallPad 1.5 → 2, medPad 2.25 → 2, largePad
            ' 5 and the drawing-number font 9.375 → 9.
            Dim tinyPad As Integer = scaleFactor * 3
            Dim smallPad As Integer = scaleFactor * 6
            Dim medPad As Integer = scaleFactor * 9
            Dim sDrawingNumber_FontSize As Integer = scaleFactor * 37.5

            Dim sStatementText_FontSize As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_3
            Dim sStatementText_FontSize_L1 As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_4
            Dim sStatementText_FontSize_L2 As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_5
            Dim largePad As Integer = scaleFactor * 20
            Dim sStatementText_FontSize_FT As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_8

            '1. Statement Box ('Statement' + 'Customer'):
            Dim innerStatementBoxE As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "StatmentBox", String.Empty, sStatementText_FontSize_L2, imgStatement.Height + (2 * smallPad), imgStatement.Width + (2 * smallPad))
            innerStatementBoxE.TextPadding.Top = medPad
            innerStatementBoxE.TextPadding.Left = medPad
            canvasHeight += innerStatementBoxE.Height
            canvasWidth += innerStatementBoxE.Width

            Dim innerStatementImageE As DrawingImageElement = CreateImageElement(nidDrawing, "StatementElement", imgStatement)
            innerStatementImageE.X = innerStatementBoxE.X + smallPad
            innerStatementImageE.Y = innerStatementBoxE.Y + smallPad

            ' The customer box is 1.5 times as tall as the statement box and starts smallPad above
            ' the statement box's bottom edge, so the two borders overlap. canvasHeight therefore
            ' grows by only Height - smallPad.
            Dim aboutCustomer As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "CustomerNameBox", "Company Name:", sStatementText_FontSize_L1, innerStatementBoxE.Height * 1.5, innerStatementBoxE.Width)
            aboutCustomer.X = innerStatementBoxE.X
            aboutCustomer.Y = innerStatementBoxE.Y + innerStatementBoxE.Height - smallPad
            canvasHeight += aboutCustomer.Height - smallPad
            Dim customerName As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "CompanyName", dwg.Info.CompanyName, sStatementText_FontSize, ContentAlignment.MiddleLeft, (2 / 3) * aboutCustomer.Height, aboutCustomer.Width - (2 * smallPad))
            customerName.X = aboutCustomer.X + medPad
            ' Shifting the text down by one font size keeps it clear of the box's own "Company
            ' Name:" label.
            customerName.Y = aboutCustomer.Y + medPad + sStatementText_FontSize

            'Drawing Number:
            Dim dwgDescBox As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "DrawingNumberBox", "Drawing #:", sStatementText_FontSize_L1, aboutCustomer.Height * 1.7, imgContactCard.Width + (2 * smallPad))
            dwgDescBox.X = canvasWidth - dwgDescBox.Width
            dwgDescBox.Y = aboutCustomer.Y + aboutCustomer.Height - smallPad
            canvasHeight += dwgDescBox.Height - smallPad
            Dim dwgDescText As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "DrawingNumber", dwg.DrawingNumberString, sDrawingNumber_FontSize, ContentAlignment.MiddleLeft, 0.6 * aboutCustomer.Height, (2 / 3) * dwgDescBox.Width)
            dwgDescText.X = dwgDescBox.X + medPad
            ' The Y offset of twice the font size pushes the number below the "Drawing #:" label.
            dwgDescText.Y = dwgDescBox.Y + medPad + (2 * sDrawingNumber_FontSize) 'Forces text to top

            ' When RevisionNumber is negative, both the label and the number get empty text. Their
            ' elements are still created and still take up space after the drawing number.
            Dim dwgDescText_RevLabel As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "RevisionNumberLabel", If(dwg.RevisionNumber >= 0, "Rev", String.Empty), sStatementText_FontSize_L1, ContentAlignment.MiddleLeft, dwgDescText.Height, (1 / 6) * dwgDescBox.Width)
            dwgDescText_RevLabel.X = dwgDescText.X + dwgDescText.Width
            dwgDescText_RevLabel.Y = dwgDescText.Y

            ' The revision number sits directly right of the "Rev" label and reuses the label's
            ' width and the drawing number's height.
            Dim dwgDescText_RevNumber As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "RevisionNumber", If(dwg.RevisionNumber >= 0, dwg.RevisionNumber, String.Empty), sDrawingNumber_FontSize, ContentAlignment.MiddleLeft, dwgDescText.Height, dwgDescText_RevLabel.Width)
            dwgDescText_RevNumber.X = dwgDescText_RevLabel.X + dwgDescText_RevLabel.Width
            dwgDescText_RevNumber.Y = dwgDescText_RevLabel.Y

            'Reference Data:
            Dim referenceDataBox As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "ReferenceDataBox", "Reference Data:", sStatementText_FontSize_L1, dwgDescBox.Height, canvasWidth - dwgDescBox.Width + smallPad)
            referenceDataBox.X = aboutCustomer.X
            referenceDataBox.Y = dwgDescBox.Y
            Dim refDataText As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "ReferenceDate", dwg.Info.ReferenceData, sStatementText_FontSize, ContentAlignment.MiddleLeft, (2 / 3) * referenceDataBox.Height, referenceDataBox.Width - (2 * smallPad))
            refDataText.Multiline = True
            refDataText.X = referenceDataBox.X + medPad
            refDataText.Y = referenceDataBox.Y + medPad + Math.Round(1.5 * sStatementText_FontSize) 'Forces text to top

            'Contact Card Box:
            Dim contactCardBox As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "ContactCardBox", String.Empty, sStatementText_FontSize_L1, (2 * (smallPad + sStatementText_FontSize_L1)) + imgContactCard.Height, dwgDescBox.Width)
            contactCardBox.TextPadding.Top = 0
            contactCardBox.TextPadding.Left = 0
            contactCardBox.X = dwgDescBox.X
            contactCardBox.Y = dwgDescBox.Y + dwgDescBox.Height - smallPad
            ' This is the last addition to canvasHeight. Every section after this sits in the same
            ' bottom row, and the date text below relies on canvasHeight already being final.
            canvasHeight += contactCardBox.Height - smallPad

            Dim imgContactCardE As DrawingImageElement = CreateImageElement(nidDrawing, "ContactCardElement", imgContactCard)
            imgContactCardE.X = contactCardBox.X + smallPad
            imgContactCardE.Y = contactCardBox.Y + smallPad

            Dim notToScaleElem As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "NotToScaleBox", "Not to Scale", sStatementText_FontSize_L2, 2 * (sStatementText_FontSize_L2 + smallPad), 0.4 * imgContactCardE.Width)
            notToScaleElem.TextAlignment = ContentAlignment.MiddleCenter
            notToScaleElem.X = contactCardBox.X
            ' Bottom-aligned inside the contact card box: Y = box bottom minus the strip's height.
            notToScaleElem.Y = contactCardBox.Y + (contactCardBox.Height - notToScaleElem.Height)

            Dim revisionText As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "Revision", "Rev. 10-01-2015", sStatementText_FontSize_FT, ContentAlignment.MiddleRight, sStatementText_FontSize_FT + medPad, 0.4 * contactCardBox.Width)
            ' Anchored to the box's bottom-right corner, inset by 2·smallPad from the right and
            ' smallPad from the bottom.
            revisionText.X = contactCardBox.X + contactCardBox.Width - (revisionText.Width + (2 * smallPad))
            revisionText.Y = contactCardBox.Y + contactCardBox.Height - (revisionText.Height + smallPad)

            '2. Tolerances Box (x2):
            Dim tolerancesBox As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "TolerancesBox", String.Empty, sStatementText_FontSize_L1, contactCardBox.Height, imgTolerances.Width + (2 * smallPad) + medPad)
            tolerancesBox.X = contactCardBox.X - tolerancesBox.Width + smallPad
            tolerancesBox.Y = contactCardBox.Y

            Dim imgToleranceE As DrawingImageElement = CreateImageElement(nidDrawing, "TolerancesElement", imgTolerances)
            ' Centres the image in the box. For example, a box 100 wide with an image 80 wide
            ' gives X = box.X + 10.
            imgToleranceE.X = tolerancesBox.X + Math.Round((tolerancesBox.Width - imgToleranceE.Width) / 2)
            imgToleranceE.Y = tolerancesBox.Y + Math.Round((tolerancesBox.Height - imgToleranceE.Height) / 2)

            ' Takes the top half of the bottom row: (contact height - smallPad) / 2. Its width is
            ' tolerancesBox.X + smallPad, so when the left column starts at x = 0, its right
            ' border overlaps the tolerances box by smallPad.
            Dim projectBox As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "ProjectNameBox", "Project Name:", sStatementText_FontSize_L1, (contactCardBox.Height - smallPad) / 2, tolerancesBox.X + smallPad)
            projectBox.X = referenceDataBox.X
            projectBox.Y = contactCardBox.Y
            Dim projectText As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "ProjectName", dwg.Info.ProjectName, sStatementText_FontSize, ContentAlignment.TopLeft, (2 / 3) * projectBox.Height, projectBox.Width - (2 * smallPad))
            projectText.Multiline = True
            projectText.X = projectBox.X + medPad
            projectText.Y = projectBox.Y + medPad + Math.Round(1.5 * sStatementText_FontSize)
            'Forces text to top

            Dim auditInfoBox As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "AuditInfoBox", "Generated By", sStatementText_FontSize_L1, 2 * (sStatementText_FontSize_L1 + smallPad), projectBox.Width)
            auditInfoBox.TextAlignment = ContentAlignment.MiddleCenter
            auditInfoBox.Fill.BackgroundColor = Color.LightGray
            auditInfoBox.X = projectBox.X
            auditInfoBox.Y = projectBox.Y + (projectBox.Height - smallPad)

            ' The height fills what is left of the row. With project height P, header height A and
            ' contact height C, the date box starts at C.Y + P + A - 2·smallPad and ends at
            ' exactly C.Y + C, flush with the contact card bottom. The date and initials boxes are
            ' each (A.W + smallPad) / 2 wide. They overlap by smallPad, so together they span
            ' exactly the header box's width.
            Dim auditInfoDate As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "DateBox", "Date", largePad, contactCardBox.Height - (projectBox.Height + auditInfoBox.Height) + (2 * smallPad), (auditInfoBox.Width + smallPad) / 2)
            auditInfoDate.TextAlignment = ContentAlignment.TopCenter
            auditInfoDate.X = auditInfoBox.X
            auditInfoDate.Y = auditInfoBox.Y + (auditInfoBox.Height - smallPad)

            Dim auditInfoInit As RectangleShapeElement = CreateStandardBoxElement(nidDrawing, scaleFactor, "InitialsBox", "Initials", largePad, auditInfoDate.Height, auditInfoDate.Width)
            auditInfoInit.TextAlignment = ContentAlignment.TopCenter
            auditInfoInit.X = auditInfoDate.X + auditInfoDate.Width - smallPad
            auditInfoInit.Y = auditInfoDate.Y

            ' Draws a divider across both audit boxes, 2·largePad below their top edge, under the
            ' TopCenter "Date" and "Initials" labels.
            Dim auditInfoLineH As LineShapeElement = CreateStandardLineElement(nidDrawing, scaleFactor, "AuditInfoLine_H", LineOrientation.Horizontal, auditInfoBox.Width)
            auditInfoLineH.StrokeWidth = tinyPad
            auditInfoLineH.X = auditInfoBox.X
            auditInfoLineH.Y = auditInfoDate.Y + (2 * largePad)

            ' Uses the drawing date when it has one, otherwise today's date, in two-digit
            ' month/day/year form.
            Dim auditInfoDateText As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "Date", If(dwg.DrawingDate.HasValue, dwg.DrawingDate.Value.ToString("MM/dd/yy"), Date.Today.ToString("MM/dd/yy")), sStatementText_FontSize_L2, ContentAlignment.MiddleCenter, 1.5 * sStatementText_FontSize_L2, auditInfoDate.Width - (2 * smallPad))
            auditInfoDateText.X = auditInfoDate.X + Math.Round((auditInfoDate.Width - auditInfoDateText.Width) / 2)
            ' Centres the date vertically in the space between the divider and the canvas bottom
            ' less smallPad. The initials text below reuses this Y so that both values line up.
            auditInfoDateText.Y = auditInfoLineH.Y + auditInfoLineH.StrokeWidth + Math.Round((canvasHeight - (auditInfoLineH.Y + smallPad + auditInfoDateText.Height)) / 2)

            Dim auditInfoInitText As TextElement = CreateStandardTextElement(nidDrawing, scaleFactor, "Initials", dwg.Info.Initials, sStatementText_FontSize_L2, ContentAlignment.MiddleCenter, 1.5 * sStatementText_FontSize_L2, auditInfoInit.Width - (2 * smallPad))
            auditInfoInitText.X = auditInfoInit.X + Math.Round((auditInfoInit.Width - auditInfoInitText.Width) / 2)
            auditInfoInitText.Y = auditInfoDateText.Y

            ' The canvas size is applied only after every element exists. The width never grows
            ' beyond the statement box width set at the start.
            nidDrawing.Canvas.Height = canvasHeight
            nidDrawing.Canvas.Width = canvasWidth

            ' Image.FromStream keeps reading from its stream, so this stream must stay open while
            ' the returned image is in use.
            Dim stream As New System.IO.MemoryStream()
            nidDrawing.Save(stream)

            Return Image.FromStream(stream)
        End Function

#End Region

#Region "Thumbnail"

        ''' <summary>
        ''' Renders the item as a quarter-scale JPEG rotated 90°, with a resize width of 110 and 30
        ''' pixels of right padding. The rendering goes through the same ActionResult that is
        ''' returned.
        ''' </summary>
        Public Shared Function CreateThumbnail(aItem As IAssemblyItem, height As Integer, userId As String) As ActionResult
            Dim result As New ActionResult()
            Dim itemImage As Image

            itemImage = GetImage_AssemblyItem(0.25, aItem, New DisplaySettings(), False, ImageFormat.Jpeg, 0, 110, RotateFlipType.Rotate90FlipNone, New Padding(0, 0, 30, 0), result, userId)

            ' If the status is not Ok or no image came back, the result is returned with whatever
            ' entries the renderer left in it.
            If result.Status = IActionResultItem.ActionStatus.Ok And itemImage IsNot Nothing Then

                ' Only images taller than the limit are altered, with width 0 and the requested
                ' height.
                If itemImage.Height > height Then
                    itemImage = ImageHelper.GetAlteredImage(0, height, itemImage, ImageFormat.Jpeg, True)
                End If

                ' On success, the entries are replaced by exactly one Ok entry keyed by the item
                ' Id and carrying the image as its only payload.
                result.Entries.Clear()
                result.Entries.Add(New ActionResultItem(CStr(aItem.Id), IActionResultItem.ActionStatus.Ok, New List(Of Object) From {
                    itemImage
                }, String.Empty))
            End If

            Return result
        End Function

#End Region


#Region "Assembly Item"

        ''' <summary>
        ''' Convenience overload that centres the label text.
        ''' </summary>
        Public Shared Function GetDrawingElement_AssemblyItem_Inset_LabelBox(ByRef nidDrawing As ImageDraw, scaleFactor As Double,
                                                                             ByVal elementName As String, ByVal text As String,
                                                                             fontSize As Integer, strokeWidth As Integer,
                                                                             ByVal height As Integer, width As Integer,
                                                                             ByRef canvasHeight As Integer) As RectangleShapeElement
            Return GetDrawingElement_AssemblyItem_Inset_LabelBox(nidDrawing, scaleFactor, elementName, text, fontSize, strokeWidth, ContentAlignment.MiddleCenter, height, width, canvasHeight)
        End Function

        ''' <summary>
        ''' Bolds the text and stacks the box below the previous one through the ByRef canvasHeight.
        ''' The counter grows by Height - strokeWidth, and the box's bottom is set at the new value.
        ''' For example, starting at 0 with height 40 and stroke 2, the counter becomes 38 and Y
        ''' becomes -2. The next such box gets Y = 36, so each box overlaps the previous border by
        ''' one stroke width.
        ''' </summary>
        Public Shared Function GetDrawingElement_AssemblyItem_Inset_LabelBox(ByRef nidDrawing As ImageDraw, scaleFactor As Double,
                                                                             ByVal elementName As String, ByVal text As String,
                                                                             fontSize As Integer, strokeWidth As Integer, textAlignment As ContentAlignment,
                                                                             ByVal height As Integer, width As Integer,
                                                                             ByRef canvasHeight As Integer) As RectangleShapeElement
            Dim resElement As RectangleShapeElement

            resElement = CreateStandardBoxElement(nidDrawing, scaleFactor, elementName, text, fontSize, height, width)
            resElement.Font.Bold = True
            resElement.TextAlignment = textAlignment
            resElement.StrokeWidth = strokeWidth

            canvasHeight += resElement.Height - strokeWidth
            resElement.Y = canvasHeight - (resElement.Height)

            Return resElement
        End Function

        ''' <summary>
        ''' Convenience overload that left-aligns the text, vertically centred.
        ''' </summary>
        Public Shared Function GetDrawingElement_AssemblyItem_Inset_InfoBox(ByRef nidDrawing As ImageDraw, scaleFactor As Double,
                                                                            ByVal elementName As String, ByVal text As String,
                                                                            fontSize As Integer, strokeWidth As Integer,
                                                                            height As Integer, width As Integer, x As Integer, y As Integer) As RectangleShapeElement

            Return GetDrawingElement_AssemblyItem_Inset_InfoBox(nidDrawing, scaleFactor, elementName, text, fontSize, strokeWidth, ContentAlignment.MiddleLeft, height, width, x, y)
        End Function


        ''' <summary>
        ''' Unlike the label box, this neither bolds the text nor touches any canvas height counter.
        ''' The caller supplies the absolute X and Y.
        ''' </summary>
        Public Shared Function GetDrawingElement_AssemblyItem_Inset_InfoBox(ByRef nidDrawing As ImageDraw, scaleFactor As Double,
                                                                            ByVal elementName As String, ByVal text As String,
                                                                            fontSize As Integer, strokeWidth As Integer, textAlignment As ContentAlignment,
                                                                            height As Integer, width As Integer, x As Integer, y As Integer) As RectangleShapeElement
            Dim resElement As RectangleShapeElement

            resElement = CreateStandardBoxElement(nidDrawing, scaleFactor, elementName, text, fontSize, height, width)
            resElement.TextAlignment = textAlignment
            resElement.StrokeWidth = strokeWidth
            resElement.X = x
            resElement.Y = y

            Return resElement
        End Function

        ''' <summary>
        ''' Forwards with an empty Padding.
        ''' </summary>
        Public Shared Function GetDrawingElement_AssemblyItem(ByRef nidDrawing As ImageDraw, scaleFactor As Double, assemblyItm As AssemblyItem, displaySettings As DisplaySettings, includeMarkup As Boolean, imageFormat As ImageFormat, rotateFlip As RotateFlipType, ByRef result As ActionResult, userId As String) As DrawingImageElement
            Return GetDrawingElement_AssemblyItem(nidDrawing, scaleFactor, assemblyItm, displaySettings, includeMarkup, imageFormat, rotateFlip, New Padding(), result, userId)
        End Function

        ''' <summary>
        ''' Renders the item to an Image and wraps it in an element named "assemblyItem_" plus the
        ''' item Id, at position 0, 0. Any rendering status lands in the ByRef result.
        ''' </summary>
        Public Shared Function GetDrawingElement_AssemblyItem(ByRef nidDrawing As ImageDraw, scaleFactor As Double, assemblyItm As AssemblyItem, displaySettings As DisplaySettings, includeMarkup As Boolean, imageFormat As ImageFormat, rotateFlip As RotateFlipType, padding As Padding, ByRef result As ActionResult, userId As String) As DrawingImageElement
            Dim itemImage As Image = GetImage_AssemblyItem(scaleFactor, assemblyItm, displaySettings, includeMarkup, imageFormat, rotateFlip, padding, result, userId)
            Dim resElement As DrawingImageElement = CreateImageElement(nidDrawing, "assemblyItem_" & CStr(assemblyItm.Id), itemImage, 0, 0)

            Return resElement
        End Function

        ''' <summary>
        ''' Forwards with 0 for both resize dimensions and an empty Padding.
        ''' </summary>
        Public Shared Function GetImage_AssemblyItem(scaleFactor As Double, assemblyItm As AssemblyItem, displaySettings As DisplaySettings, includeMarkup As Boolean, imageFormat As ImageFormat, rotateFlip As RotateFlipType, ByRef result As ActionResult, userId As String) As Image
            Return GetImage_AssemblyItem(scaleFactor, assemblyItm, displaySettings, includeMarkup, imageFormat, 0, 0, rotateFlip, New Padding(), result, userId)
        End Function

        ''' <summary>
        ''' Forwards with 0 for both resize dimensions, keeping the caller's padding.
        ''' </summary>
        Public Shared Function GetImage_AssemblyItem(scaleFactor As Double, assemblyItm As AssemblyItem, displaySettings As DisplaySettings, includeMarkup As Boolean, imageFormat As ImageFormat, rotateFlip As RotateFlipType, padding As Padding, ByRef result As ActionResult, userId As String) As Image
            Return GetImage_AssemblyItem(scaleFactor, assemblyItm, displaySettings, includeMarkup, imageFormat, 0, 0, rotateFlip, padding, result, userId)
        End Function

        ''' <summary>
        ''' Forwards the resize dimensions with an empty Padding.
        ''' </summary>
        Public Shared Function GetImage_AssemblyItem(scaleFactor As Double, assemblyItm As AssemblyItem, displaySettings As DisplaySettings, includeMarkup As Boolean, imageFormat As ImageFormat, resizeHeight As Double, resizeWidth As Double, rotateFlip As RotateFlipType, ByRef result As ActionResult, userId As String) As Image
            Return GetImage_AssemblyItem(scaleFactor, assemblyItm, displaySettings, includeMarkup, imageFormat, resizeHeight, resizeWidth, rotateFlip, New Padding(), result, userId)
        End Function

#End Region

    End Class
End Namespace
