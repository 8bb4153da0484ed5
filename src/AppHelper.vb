' Shared helpers for a web application that fall into three groups. The first covers JSON,
' configuration, session and encryption utilities. The second covers disk operations, which report
' success or failure through ActionResult entries instead of throwing. The third builds ImageDraw
' drawings: small factories add image, text, box and line elements, and larger routines use them
' to place thermowell and sensor template images and to stack table-like info boxes upward from a
' given bottom edge. The drawing routines hand layout results back through ByRef parameters such
' as boxWidth, boxHeight, stemLeftEndX and lastTagNumberIndex. Template images are loaded from
' application-relative paths only to measure them, and the elements then refer to those files by
' path.
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Resources
Imports Neodynamic.WebControls.ImageDraw
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Business
Imports Shenker.Library.Utilities
Imports Telerik.Windows.Zip
Imports Telerik.Windows.Zip.Extensions
Imports System.Configuration
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.IO

''' <summary>
''' NotInheritable, with only Shared members and no fields, so nothing is kept between calls; each
''' method re-reads the configuration, lists or images it needs.
''' </summary>
Public NotInheritable Class AppHelper

	''' <summary>
	''' Overload with no fallback. A missing key, an empty object or a Nothing object yields Nothing
	''' through CStr(Nothing).
	''' </summary>
	Public Shared Function ParseJSONObjectValue(jObj As JObject, key As String) As String
		Return ParseJSONObjectValue(jObj, key, Nothing)
	End Function

	''' <summary>
	''' Looks the key up with JObject.TryGetValue, which is an exact property-name match. A found
	''' token becomes text through ToString: a string value comes back without quotes, while an
	''' object or array comes back as formatted JSON. The fallback goes through CStr, so passing 5
	''' returns "5".
	''' </summary>
	Public Shared Function ParseJSONObjectValue(jObj As JObject, key As String, defaultValue As Object) As String
		If jObj IsNot Nothing Then
			' HasValues is False for an empty object such as {}, which skips the lookup and keeps
			' the fallback.
			If jObj.HasValues Then
				Dim propValue As JToken = Nothing
				jObj.TryGetValue(key, propValue)
				' A property that is present but holds a JSON null still yields a token, so its
				' text replaces the fallback.
				If propValue IsNot Nothing Then defaultValue = propValue.ToString()
			End If
		End If

		Return CStr(defaultValue)
	End Function

	''' <summary>
	''' Reports whether the text parses as any JSON token, not only an object or array, so "42" or
	''' "true" also count. Any exception from the parser, including the one for Nothing input, is
	''' swallowed and reported as False.
	''' </summary>
	Public Shared Function IsJSON(input As String) As Boolean
		Dim result As Boolean = True
		Try
			' The parsed token is discarded; the parse is done only to see whether it throws.
			Dim parsed As JToken = JToken.Parse(input)

		Catch ex As Exception
			result = False
		End Try
		Return result
	End Function

	''' <summary>
	''' Reads the appSettings section. A name that is not configured returns Nothing instead of
	''' throwing.
	''' </summary>
	Public Shared Function GetAppSetting(name As String) As String
		Return ConfigurationManager.AppSettings(name)
	End Function

	''' <summary>
	''' Copies the key names into a new list, so callers can add or remove session entries while
	''' walking the result. It needs a current HTTP request with session state; outside a request,
	''' HttpContext.Current is Nothing.
	''' </summary>
	Public Shared Function GetCurrentSessionKeys() As List(Of String)
		Dim keys As New List(Of String)
		' Session.Keys enumerates the names only; the values stay in the session.
		For Each key As String In HttpContext.Current.Session.Keys
			keys.Add(key)
		Next
		Return keys
	End Function

	''' <summary>
	''' Every call builds a new ConfigurationSettingsResource and casts what Retrieve returns.
	''' DirectCast throws InvalidCastException if the resource yields another type.
	''' </summary>
	Public Shared Function GetConfigurationSettings() As ConfigurationSettings
		Dim res As New ConfigurationSettingsResource()
		' Encrypt and Decrypt each call this, so each call re-reads the key and IV.
		Return DirectCast(res.Retrieve(), ConfigurationSettings)
	End Function

	''' <summary>
	''' Overwrites the caller's string in place with its TripleDES ciphertext, using the key and IV
	''' from the configuration settings. Decrypt reverses it only while those two settings stay the
	''' same; text encrypted under an earlier key and IV cannot be read back.
	''' </summary>
	Public Shared Sub Encrypt(ByRef value As String)
		Dim settings As ConfigurationSettings = GetConfigurationSettings()
		value = Utilities.Cryptography.GetSymmetricEncryptionString(value, Utilities.Cryptography.SymmetricEncryptionAlgorithms.TripleDES, settings.TripleDesKey, settings.TripleDesIV)
	End Sub

	''' <summary>
	''' Counterpart of Encrypt. The ByRef argument holds ciphertext before the call and plaintext
	''' after it.
	''' </summary>
	Public Shared Sub Decrypt(ByRef value As String)
		Dim settings As ConfigurationSettings = GetConfigurationSettings()
		value = Utilities.Cryptography.GetSymmetricDecryptionString(value, Utilities.Cryptography.SymmetricEncryptionAlgorithms.TripleDES, settings.TripleDesKey, settings.TripleDesIV)
	End Sub

	''' <summary>
	''' Flattens a control tree depth first, listing each control before its own descendants and
	''' leaving out the starting control. Example: a panel holding A (with child A1) and B yields A,
	''' A1, B. Recursion depth equals the tree depth.
	''' </summary>
	Public Shared Function GetChildControls(ByRef ctl As System.Web.UI.Control) As List(Of System.Web.UI.Control)
		Dim controls As New List(Of System.Web.UI.Control)
		For Each c As System.Web.UI.Control In ctl.Controls
			controls.Add(c)
			controls.AddRange(GetChildControls(c))
		Next
		Return controls
	End Function

	Public Shared Function DirectoryExists(ByVal physicalPath As String) As Boolean
		Return Directory.Exists(physicalPath)
	End Function

	''' <summary>
	''' Writes an object's bytes under physicalPath, creating the folder first. The parameter is
	''' typed Object, so FullName and BinaryContent are bound late at run time. An argument missing
	''' either member throws, and that exception is caught and reported as an error entry. Every
	''' outcome is reported through "DiskStorageResult" entries, never by an exception.
	''' </summary>
	Public Shared Function StoreFileOnDisk(physicalPath As String, ByVal file As Object) As ActionResult
		Dim result As New ActionResult()
		Try
			' CreateDirectory also creates any missing parent folders, so a deep path needs no
			' separate setup.
			If Not Directory.Exists(physicalPath) Then Directory.CreateDirectory(physicalPath)
			'Store the file only if it does not already exist
			If Not System.IO.File.Exists(physicalPath & "/" & file.FullName) Then
				' FileMode.Create would truncate an existing file; the existence check above is
				' what keeps an existing file from being replaced.
				Using stream As New FileStream(physicalPath & "/" & file.FullName, FileMode.Create)
					stream.Write(file.BinaryContent, 0, file.BinaryContent.Length)
				End Using
				' A Complete entry marks success, so callers can tell a write from a skipped
				' duplicate by the entry status.
				result.Entries.Add(New ActionResultItem("DiskStorageResult", ActionResultItem.ActionStatus.Complete))
			Else
				result.Entries.Add(New ActionResultItem("DiskStorageResult", ActionResultItem.ActionStatus.Error, "The file already exists in the destination folder: " & file.FullName))
			End If

		Catch ex As Exception
			' The exception message becomes the entry text; the exception itself does not reach
			' the caller.
			result.Entries.Add(New ActionResultItem("DiskStorageResult", ActionResultItem.ActionStatus.Error, ex.Message))
		End Try
		Return result
	End Function

	''' <summary>
	''' Same contract as the late-bound overload, but the bytes come from a MemoryStream. WriteTo
	''' copies the stream's entire contents regardless of its current Position, so the caller need
	''' not rewind it.
	''' </summary>
	Public Shared Function StoreFileOnDisk(physicalPath As String, fileName As String, ms As MemoryStream) As ActionResult
		Dim result As New ActionResult()
		Try
			' Missing folders are created before the existence test, so a new destination never
			' reports an error for a missing folder.
			If Not Directory.Exists(physicalPath) Then Directory.CreateDirectory(physicalPath)
			'Store the file only if it does not already exist
			If Not File.Exists(physicalPath & "/" & fileName) Then
				Using stream As New FileStream(physicalPath & "/" & fileName, FileMode.Create)
					ms.WriteTo(stream)
				End Using
				result.Entries.Add(New ActionResultItem("DiskStorageResult", ActionResultItem.ActionStatus.Complete))
			Else
				result.Entries.Add(New ActionResultItem("DiskStorageResult", ActionResultItem.ActionStatus.Error, "The file already exists in the destination: " & fileName))
			End If

		Catch ex As Exception
			result.Entries.Add(New ActionResultItem("DiskStorageResult", ActionResultItem.ActionStatus.Error, ex.Message))
		End Try
		Return result
	End Function

	''' <summary>
	''' Deletes a file given its full path. A path that does not exist is reported as an error entry
	''' with the text "FileNotFound" instead of counting as success. IO or permission failures
	''' become error entries carrying the exception message.
	''' </summary>
	Public Shared Function DeleteFileFromDisk(fullPath As String) As ActionResult
		Dim result As New ActionResult()
		Try
			If File.Exists(fullPath) Then
				' The Exists check and the Delete are separate calls, so a file removed in between
				' surfaces through the Catch.
				File.Delete(fullPath)
				result.Entries.Add(New ActionResultItem("DiskDeleteResult", ActionResultItem.ActionStatus.Complete))
			Else
				result.Entries.Add(New ActionResultItem("DiskDeleteResult", ActionResultItem.ActionStatus.Error, "FileNotFound"))
			End If

		Catch ex As Exception
			result.Entries.Add(New ActionResultItem("DiskDeleteResult", ActionResultItem.ActionStatus.Error, ex.Message))
		End Try
		Return result
	End Function

	''' <summary>
	''' Moves a file and creates the destination folder on the way. The folder is the toPath text
	''' passed through TextUtil.LeftToLast, first with "/" and then with "\", and it is created
	''' before FileInfo.MoveTo runs. MoveTo throws when a file already exists at toPath, and that
	''' exception becomes a "DiskMoveResult" error entry.
	''' </summary>
	Public Shared Function MoveFileOnDisk(fromPath As String, ByVal toPath As String) As ActionResult
		Dim result As New ActionResult()
		Try
			Dim fileInfo As New FileInfo(fromPath)
			If fileInfo.Exists Then
				Dim newPhysicalPath As String = TextUtil.LeftToLast(TextUtil.LeftToLast(toPath, "/"), "\")
				If Not Directory.Exists(newPhysicalPath) Then Directory.CreateDirectory(newPhysicalPath)
				' MoveTo also updates fileInfo to the new location; nothing here reads it
				' afterwards.
				fileInfo.MoveTo(toPath)

			Else
				result.Entries.Add(New ActionResultItem("DiskMoveResult", ActionResultItem.ActionStatus.Error, "The file to be moved cannot be found: " & fromPath))
			End If

		Catch ex As Exception
			result.Entries.Add(New ActionResultItem("DiskMoveResult", ActionResultItem.ActionStatus.Error, ex.Message))
		End Try
		Return result
	End Function

	''' <summary>
	''' Copies a file with the same folder preparation as MoveFileOnDisk. With overWrite False,
	''' FileInfo.CopyTo throws if toPath exists, and the failure is returned as a "DiskCopyResult"
	''' error entry; with True the existing file is replaced.
	''' </summary>
	Public Shared Function CopyFileOnDisk(fromPath As String, ByVal toPath As String, overWrite As Boolean) As ActionResult
		Dim result As New ActionResult()
		Try
			Dim fileInfo As New FileInfo(fromPath)
			If fileInfo.Exists Then
				Dim newPhysicalPath As String = TextUtil.LeftToLast(TextUtil.LeftToLast(toPath, "/"), "\")
				If Not Directory.Exists(newPhysicalPath) Then Directory.CreateDirectory(newPhysicalPath)

				' The source file is left in place, unlike MoveFileOnDisk.
				fileInfo.CopyTo(toPath, overWrite)

			Else
				result.Entries.Add(New ActionResultItem("DiskCopyResult", ActionResultItem.ActionStatus.Error, "The file to be copied cannot be found: " & fromPath))
			End If

		Catch ex As Exception
			result.Entries.Add(New ActionResultItem("DiskCopyResult", ActionResultItem.ActionStatus.Error, ex.Message))
		End Try
		Return result
	End Function


	''' <summary>
	''' Uses And, not AndAlso, so File.Exists is evaluated even when the folder is missing; the
	''' result is the same. The path is joined with "/" just as both StoreFileOnDisk overloads do,
	''' so all three look at the same location.
	''' </summary>
	Public Shared Function DirectoryAndFileExist(dirPath As String, fileName As String) As Boolean
		Return Directory.Exists(dirPath) And File.Exists(dirPath & "/" & fileName)
	End Function

	''' <summary>
	''' Streams a file to the browser as an attachment. The header filename is virtualFileName, so
	''' the name the browser saves can differ from the name on disk. A missing file writes nothing
	''' and returns a result with no entries; only exceptions add a "DownloadFromDisk" error entry.
	''' </summary>
	Public Shared Function DownloadFile(responseObject As HttpResponse, fi As FileInfo, mimeType As String, virtualFileName As String) As ActionResult
		'Download file
		Dim result As New ActionResult()
		Try
			If File.Exists(fi.FullName) Then
				' Clearing the buffered content and headers first drops anything the page already
				' wrote, which would otherwise be mixed into the file bytes.
				responseObject.ClearContent()
				responseObject.ClearHeaders()
				responseObject.Clear()
				' The attachment disposition tells the browser to save the response instead of
				' displaying it.
				responseObject.AddHeader("Content-Disposition", "attachment;filename=" & virtualFileName)
				' Content-Length comes from the FileInfo snapshot, so fi must describe the same
				' file that WriteFile sends.
				responseObject.AddHeader("Content-Length", fi.Length.ToString())
				responseObject.ContentType = mimeType
				responseObject.WriteFile(fi.FullName)
				responseObject.Flush()

				' After Close the response can no longer be written to. CompleteRequest then skips
				' the remaining pipeline events, so no page output is appended; a caller must not
				' write to the response after this method returns.
				responseObject.Close()
				HttpContext.Current.ApplicationInstance.CompleteRequest()
			End If

		Catch ex As Exception
			result.Entries.Add(New ActionResultItem("DownloadFromDisk", ActionResultItem.ActionStatus.Error, ex.Message))
		End Try
		Return result
	End Function

	''' <summary>
	''' Builds a zip in memory from the given files. Each entry is read from file.FilePath
	''' concatenated directly with file.FullName, so FilePath has to end with a separator. Each
	''' entry is named after the file's FriendlyName attribute, or after FullName when that
	''' attribute is empty.
	''' </summary>
	Public Shared Function CreateZipFile(sourceFiles As List(Of LANDAVELFile), ByRef result As ActionResult) As MemoryStream
		Dim ms As New MemoryStream
		' leaveOpen True keeps ms usable after the Using block disposes the archive. Disposing is
		' what writes the zip's central directory, so the stream holds a complete zip only after
		' End Using.
		Using archive As New ZipArchive(ms, ZipArchiveMode.Create, True, Nothing)
			For Each file As LANDAVELFile In sourceFiles
				Dim friendlyName As String = file.GetAttributeString("FriendlyName")
				If String.IsNullOrEmpty(friendlyName) Then friendlyName = file.FullName
				' A file that cannot be read throws out of this method; no error entry is recorded
				' for it.
				ZipFile.CreateEntryFromFile(archive, file.FilePath & file.FullName, friendlyName)
			Next
		End Using
		' The stream's Position is not reset here, so a reader must seek to 0 first unless it uses
		' WriteTo or ToArray.
		Return ms
	End Function

	''' <summary>
	''' Every call retrieves the full list again from StateProvinceListResource; nothing is cached
	''' in this class.
	''' </summary>
	Public Shared Function GetStateProvinces() As List(Of StateProvince)
		Dim res As New StateProvinceListResource()
		Return DirectCast(res.Retrieve(), List(Of StateProvince))
	End Function

	Public Shared Function GetStateProvince(abbreviation As String) As StateProvince
		' Linear search that compares each Abbreviation with = and takes the first match.
		Dim found As StateProvince = GetStateProvinces().Find(Function(obj) CStr(obj.Abbreviation) = abbreviation)
		If found IsNot Nothing Then Return found

		' No match returns a new empty StateProvince, so callers never get Nothing and must
		' inspect the returned fields instead.
		Return New StateProvince()
	End Function

	Public Shared Function GetCountries() As List(Of Country)
		Dim res As New CountryListResource()
		Return DirectCast(res.Retrieve(), List(Of Country))
	End Function

	''' <summary>
	''' Same pattern as GetStateProvince, matching countryCode against each Country's Abbreviation.
	''' No match gives an empty Country, not Nothing.
	''' </summary>
	Public Shared Function GetCountry(countryCode As String) As Country
		Dim found As Country = GetCountries().Find(Function(obj) CStr(obj.Abbreviation) = countryCode)
		If found IsNot Nothing Then Return found

		Return New Country()
	End Function

	''' <summary>
	''' Image-element factory. The element is appended to the drawing's Elements before it is
	''' returned, so later changes to the returned object, such as size or source, apply to the
	''' element in the drawing. Elements stay in the order they are added.
	''' </summary>
	Public Shared Function CreateImageElementFromFile(ByRef nidDrawing As ImageDraw, name As String, fileSrc As String, x As Integer, y As Integer) As ImageElement
		Dim nidImage As New ImageElement()
		nidImage.Name = name
		nidImage.Source = ImageSource.File
		nidImage.SourceFile = fileSrc
		nidImage.UseSourceDpi = True
		nidImage.PreserveMetaData = True
		nidImage.X = x
		nidImage.Y = y
		' The drawing holds the same object that is returned, so callers may keep adjusting it.
		nidDrawing.Elements.Add(nidImage)
		Return nidImage
	End Function

	''' <summary>
	''' Like CreateImageElementFromFile, but draws an Image that is already loaded. The element
	''' keeps a reference to img, so the caller must not dispose it before the drawing is rendered.
	''' </summary>
	Public Shared Function CreateImageElement(ByRef nidDrawing As ImageDraw, name As String, img As Image, x As Integer, y As Integer) As ImageElement
		Dim nidImage As New ImageElement()
		nidImage.Name = name
		nidImage.Source = ImageSource.LoadedImage
		nidImage.SourceImage = img
		nidImage.UseSourceDpi = True
		nidImage.PreserveMetaData = True
		nidImage.X = x
		nidImage.Y = y
		nidDrawing.Elements.Add(nidImage)
		Return nidImage
	End Function

	''' <summary>
	''' AutoSize is turned off so the given width and height fix the text area, and the alignment
	''' places the text inside it. Height comes before width in the argument list.
	''' </summary>
	Public Shared Function CreateTextElement(ByRef nidDrawing As ImageDraw, name As String, text As String, fontName As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer, x As Integer, y As Integer) As TextElement
		Dim nidText As New TextElement()
		nidText.Name = name
		nidText.AutoSize = False
		nidText.Font.Name = fontName
		nidText.Font.Size = fontSize
		nidText.TextAlignment = textAlignment
		nidText.Width = width
		nidText.Height = height
		nidText.X = x
		nidText.Y = y
		nidText.Text = text
		nidDrawing.Elements.Add(nidText)
		Return nidText
	End Function

	''' <summary>
	''' Rectangle with a borderWidth stroke in borderColor and optional inner text. A fontSize of 0
	''' or less keeps the element's default font size; the layout routines pass 0.0F with empty text
	''' for frame-only boxes. Height comes before width in the argument list.
	''' </summary>
	Public Shared Function CreateBoxElement(ByRef nidDrawing As ImageDraw, name As String, borderColor As Color, borderWidth As Integer, text As String, fontName As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer, x As Integer, y As Integer) As RectangleShapeElement
		Dim rect As New RectangleShapeElement()
		rect.Name = name
		rect.StrokeWidth = borderWidth
		rect.StrokeFill.BackgroundColor = borderColor

		rect.Font.Name = fontName
		If fontSize > 0.0F Then rect.Font.Size = fontSize
		rect.TextAlignment = textAlignment
		rect.Width = width
		rect.Height = height
		rect.X = x
		rect.Y = y
		rect.Text = text

		nidDrawing.Elements.Add(rect)
		Return rect
	End Function

	''' <summary>
	''' Sets the bounding box from the orientation: a horizontal line of length 100 and stroke 2
	''' gets Width 100 and Height 2, and a vertical one gets Width 2 and Height 100. Antialiasing is
	''' turned off for the stroke.
	''' </summary>
	Public Shared Function CreateLineElement(ByRef nidDrawing As ImageDraw, name As String, orientation As LineOrientation, lineColor As Color, strokeWidth As Integer, length As Integer, x As Integer, y As Integer) As LineShapeElement
		Dim line As New LineShapeElement
		line.Name = name
		line.Orientation = orientation
		line.StrokeWidth = strokeWidth
		line.StrokeFill.BackgroundColor = lineColor
		' The stroke width doubles as the line's thickness in the direction across the line.
		line.Width = If(orientation = LineOrientation.Horizontal, length, strokeWidth)
		line.Height = If(orientation = LineOrientation.Vertical, length, strokeWidth)
		line.X = x
		line.Y = y
		line.StrokeAntialias = False
		nidDrawing.Elements.Add(line)
		Return line
	End Function

#Region "Manage Thermowell and Sensor Images"
	''' <summary>
	''' Places the thermowell image, and optionally the plug-and-chain image, on the drawing. The
	''' files are chosen from the process connection type and loaded only to measure them. Each
	''' template is treated as a body with 150*ratio of padding on both sides. The body is centered
	''' on the canvas bounded by minX/maxX and minY/maxY unless explicit positions are given.
	''' </summary>
	Public Shared Sub GenerateWellImage(ByRef nidDrawing As ImageDraw, ratio As Integer, minX As Integer, maxX As Integer, minY As Integer, maxY As Integer, wellX As Integer, wellCenterY As Integer, twConfig As ThermowellDesignConfiguration)
		Dim twImgFolder As String = "~/common/images/templates/wells/"
		Dim plugImgFolder As String = "~/common/images/templates/misc/"

		' A connection type with no Case leaves both paths pointing at their folders, and the
		' FromFile calls below then throw.
		Select Case twConfig.ProcessConnection.Type
			Case ProcessConnection.ProcessConnectionTypes.Flanged
				' Flanged file names follow tw_flanged_{facing}_{shank}.png, with the shank style
				' lower-cased and its underscores removed.
				twImgFolder &= "tw_flanged_" & twConfig.Flange.FacingAbbreviation.ToLower() & "_" & Replace(twConfig.ShankStyle.ToString.ToLower(), "_", String.Empty) & ".png"
				plugImgFolder &= "plug_flanged.png"

			Case ProcessConnection.ProcessConnectionTypes.Threaded
				Dim threadType As String = twConfig.Thread.ThreadType.ToString.ToLower()
				' Threaded wells add "_f" when a fitting is included; the plug file depends only
				' on the thread type.
				twImgFolder &= "tw_threaded_" & threadType & "_" & Replace(twConfig.ShankStyle.ToString.ToLower(), "_", String.Empty) & If(twConfig.Thread.IncludeFitting, "_f", String.Empty) & ".png"
				plugImgFolder &= "plug_threaded_" & threadType & ".png"

			Case ProcessConnection.ProcessConnectionTypes.Socket_Weld
				twImgFolder &= "tw_sw_" & Replace(twConfig.ShankStyle.ToString.ToLower(), "_", String.Empty) & ".png"
				plugImgFolder &= "plug_sw.png"

			Case ProcessConnection.ProcessConnectionTypes.Weld_In
				twImgFolder &= "tw_wi.png"
				plugImgFolder &= "plug_wi.png"

			Case ProcessConnection.ProcessConnectionTypes.Sanitary_Capped
				Dim capStyle As String = SanitaryWellProperties.GetCapStyleCatalogSymbol(twConfig.SanitaryWell.CapStyle).ToLower()
				' A cap catalog symbol of "x" uses the "t" image; any other symbol names its own
				' file.
				twImgFolder &= "tw_sc_" & If(capStyle <> "x", capStyle, "t") & "_" & Replace(twConfig.ShankStyle.ToString.ToLower(), "_", String.Empty) & ".png"
				plugImgFolder &= "plug_sc.png"

			Case ProcessConnection.ProcessConnectionTypes.Sanitary_Weld_In
				twImgFolder &= "tw_swi.png"
				plugImgFolder &= "plug_swi.png"
		End Select

		' MapPath turns the application-relative path into a physical file path for GDI+.
		Dim twImg As Image = Image.FromFile(HttpContext.Current.Server.MapPath(twImgFolder))
		Dim plugImg As Image = Image.FromFile(HttpContext.Current.Server.MapPath(plugImgFolder))

		' The padding is removed from both sides to get a body width: with ratio 1 and a
		' 1000-pixel well image, the body is 1000 - 300 = 700.
		Dim twPaddingLeft As Integer = 150 * ratio
		Dim plugPaddingLeft As Integer = 150 * ratio
		' Unlike the other paddings, this stays 50 whatever the ratio. The plug is drawn 50 left
		' of the well, and the total width counts that overlap once.
		Dim chainPaddingX As Integer = 50

		Dim twBodyWidth As Integer = twImg.Width - (2 * twPaddingLeft)
		Dim plugBodyWidth As Integer = plugImg.Width - (2 * plugPaddingLeft)
		' With the plug included, its body adds to the total width, less the 50 of overlap, and
		' that total is what gets centered.
		Dim twTotalWidth As Integer = twBodyWidth + (If(twConfig.IncludePlugAndChain, plugBodyWidth - chainPaddingX, 0))
		Dim canvasWidth As Integer = maxX - minX
		Dim canvasHeight As Integer = maxY - minY

		' A negative wellCenterY means center vertically: with minY 0 and maxY 800 the center is
		' 800 - 400 = 400. Both position parameters are ByVal, so these reassignments stay local.
		wellCenterY = If(wellCenterY >= 0, wellCenterY, maxY - Math.Round(canvasHeight / 2))
		' A non-negative wellX marks where the body should start, so the padding is subtracted to
		' get the image's X. Otherwise the body is centered: with minX 0, maxX 2000, a 700 body
		' and no plug, the margin is round(1300/2) = 650, so wellX = 2000 - (650 + 700 + 150) =
		' 500 and the body spans 650 to 1350. With a plug, the well shifts right by the plug body
		' plus its padding, minus 50.
		wellX = If(wellX >= 0, wellX - twPaddingLeft, maxX - (Math.Round((canvasWidth - twTotalWidth) / 2) + twBodyWidth + twPaddingLeft) + If(twConfig.IncludePlugAndChain, plugBodyWidth + plugPaddingLeft - chainPaddingX, 0))

		' twY centers the full image height, padding included, on the center line.
		Dim twY As Integer = wellCenterY - Math.Round(twImg.Height / 2)

		If twConfig.IncludePlugAndChain Then
			' The plug file is opened a second time only to read its size and is disposed right
			' after.
			Dim tmpPlug As Image = Image.FromFile(HttpContext.Current.Server.MapPath(plugImgFolder))
			' The plug is added before the thermowell, so it comes earlier in the element list
			' than the well it attaches to. It starts at wellX - 50, the same overlap counted in
			' twTotalWidth.
			Dim plug As ImageElement = CreateImageElementFromFile(nidDrawing, "Plug", String.Empty, wellX - chainPaddingX, twY)
			plug.SourceFile = plugImgFolder
			plug.Height = tmpPlug.Height
			plug.Width = tmpPlug.Width
			tmpPlug.Dispose()
		End If

		' The empty source is replaced by the virtual path on the next line; the element loads the
		' file itself when the drawing renders.
		Dim thermowell As ImageElement = CreateImageElementFromFile(nidDrawing, "Thermowell", String.Empty, wellX, twY)
		thermowell.SourceFile = twImgFolder
		thermowell.Height = twImg.Height
		thermowell.Width = twImg.Width
		' Image.FromFile keeps the file locked until Dispose, so the images are released as soon
		' as their sizes are copied.
		twImg.Dispose()
		plugImg.Dispose()
	End Sub

	''' <summary>
	''' Builds the sensor picture from right to left: stem first, then the union when there is one,
	''' then the head. Sizes and thread overlaps come from the private helpers below, and each image
	''' is loaded only to measure it. The combined body width is centered on the canvas. The ByRef
	''' stemLeftEndX returns the X where the stem body starts, plus the stem offset.
	''' </summary>
	Public Shared Sub GenerateSensorImage(ByRef nidDrawing As ImageDraw, ratio As Integer, minX As Integer, maxX As Integer, minY As Integer, maxY As Integer, ByRef stemLeftEndX As Integer, sensorCenterY As Integer, sensor As ProbeConfiguration, forFlangedWell As Boolean, forThreadedMTWell As Boolean)
		Dim stemX As Integer = 0
		Dim stemY As Integer = 0

		Dim stemHeadPaddingX As Integer = 200 * ratio

		' Assigning to Integer rounds the product: ratio 1 gives 259.375, which becomes 259, and
		' ratio 2 gives 518.75, which becomes 519. stemY, the center line minus this value, is the
		' top of the stem and union images and of the head except where the head is raised.
		Dim stemHeadPaddingY As Integer = 200 * ratio * 1.296875

		' These helper calls read the sensor before GetUnionImagePath and GetHeadImagePath replace
		' Unknown attaching-device and cold-end types with defaults.
		Dim stemPadLeft As Integer = GetStemLeftOffset(sensor)

		Dim prevBlockX As Integer = 0
		Dim unionBoxX As Integer = 0

		Dim unionPaddingX As Integer = 150 * ratio

		Dim headPaddingX As Integer = 150 * ratio
		' Because of that order, an Unknown cold-end type is treated as not BareEnds by the
		' left-overlap helper (giving 93), while the head image is then chosen as if the type were
		' BareEnds.
		Dim rightThreadOverlap As Integer = GetUnionRightThreadOverlap(sensor)

		Dim leftThreadOverlap As Integer = GetUnionLeftThreadOverlap(sensor)

		Dim stemImgPath As String = GetStemImagePath(sensor, forFlangedWell, forThreadedMTWell)

		Dim unionImgPath As String = GetUnionImagePath(sensor)

		Dim headImgPath As String = GetHeadImagePath(sensor)

		' Each path is mapped to disk and opened with GDI+; a missing template file throws out of
		' this method.
		Dim stemImg As Image = Image.FromFile(HttpContext.Current.Server.MapPath(stemImgPath))
		Dim unionImg As Image = Nothing
		' An empty union path, which GetUnionImagePath returns for Fixed bimetals, means no union
		' image is loaded and unionImg stays Nothing.
		If Not String.IsNullOrEmpty(unionImgPath) Then unionImg = Image.FromFile(HttpContext.Current.Server.MapPath(unionImgPath))
		Dim headImg As Image = Image.FromFile(HttpContext.Current.Server.MapPath(headImgPath))

		Dim stemBodyWidth As Integer = stemImg.Width - (2 * stemHeadPaddingX)
		Dim unionBodyWidth As Integer = If(Not IsNothing(unionImg), unionImg.Width - (2 * unionPaddingX), 0)
		Dim headBodyWidth As Integer = headImg.Width - (2 * headPaddingX)

		' Overlaps are subtracted only when a union exists. Example: stem body 800, union body
		' 300, head body 400 and overlaps of 28 and 93 give 1500 - 121 = 1379.
		Dim entireSensorWidth As Integer = (stemBodyWidth + unionBodyWidth + headBodyWidth) - (If(unionBodyWidth > 0, rightThreadOverlap + leftThreadOverlap, 0))
		Dim canvasWidth As Integer = maxX - minX
		Dim canvasHeight As Integer = maxY - minY

		' A negative sensorCenterY means the vertical center of the canvas, as in
		' GenerateWellImage; the parameter is ByVal.
		sensorCenterY = If(sensorCenterY >= 0, sensorCenterY, maxY - Math.Round(canvasHeight / 2))

		' Places the stem so its body's right edge falls at maxX minus half the spare width, and
		' the union and head then extend leftward. Example: minX 0, maxX 2000 and a total of 1379
		' give a margin of round(621/2) = 310 (310.5 rounds to even), so the stem body ends at
		' 1690.
		stemX = (maxX - Math.Round((canvasWidth - entireSensorWidth) / 2) - stemImg.Width) + stemHeadPaddingX
		stemY = sensorCenterY - stemHeadPaddingY

		' The stem is added first, so the union and head come after it in the element list.
		Dim stemBox As ImageElement = CreateImageElementFromFile(nidDrawing, "Sensor_Stem", stemImgPath, stemX, stemY)
		stemBox.Height = stemImg.Height
		stemBox.Width = stemImg.Width
		stemImg.Dispose()

		' For bimetals, the Fixed connection style attaches the head straight to the stem, and
		' every other style puts a union between them. bimetalWithoutUnion stays True for those
		' other styles, and it is what triggers drawing the union below.
		If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			Dim bimetalWithoutUnion As Boolean = True
			If sensor.Bimetal.ConnectionStyle = Bimetal.ConnectionStyles.Fixed Then
				bimetalWithoutUnion = False
				' The head body's right edge, prevBlockX + head width - headPaddingX, equals the
				' stem body's left edge, so head and stem abut with no overlap.
				prevBlockX = (stemBox.X + stemHeadPaddingX) - headImg.Width + headPaddingX
			Else
				'union
				unionBoxX = (stemBox.X + stemHeadPaddingX) - unionImg.Width + (unionPaddingX + rightThreadOverlap)
				' The head body's right edge lands leftThreadOverlap past the union body's left
				' edge. For bimetals both overlaps are 0 here, since the helpers return nonzero
				' values only for non-bimetal sensors or the Fixed style.
				prevBlockX = unionBoxX + unionPaddingX - headImg.Width + (headPaddingX + leftThreadOverlap)
			End If

			' For bimetals the head is added before the union, so the union comes later in the
			' element list.
			Dim headBox As ImageElement = CreateImageElementFromFile(nidDrawing, "Sensor_Head", headImgPath, prevBlockX, stemY)
			headBox.Height = headImg.Height
			headBox.Width = headImg.Width
			headImg.Dispose()

			If bimetalWithoutUnion Then
				Dim unionBox As ImageElement = CreateImageElementFromFile(nidDrawing, "Sensor_Union", unionImgPath, unionBoxX, stemY)
				unionBox.Height = unionImg.Height
				unionBox.Width = unionImg.Width
				unionImg.Dispose()
			End If

		Else
			'union
			unionBoxX = (stemBox.X + stemHeadPaddingX) - unionImg.Width + (unionPaddingX + rightThreadOverlap)
			' For non-bimetals the union body's right edge lands rightThreadOverlap past the stem
			' body's left edge, and the union is always drawn, so unionImg must have been loaded
			' from a real file for the attaching device.
			Dim unionBox As ImageElement = CreateImageElementFromFile(nidDrawing, "Sensor_Union", unionImgPath, unionBoxX, stemY)
			unionBox.Height = unionImg.Height
			unionBox.Width = unionImg.Width
			unionImg.Dispose()

			' The head overlaps the union body by leftThreadOverlap, by the same arithmetic as the
			' bimetal union branch.
			prevBlockX = unionBoxX + unionPaddingX - headImg.Width + (headPaddingX + leftThreadOverlap)
			Dim overlapHead As Integer = 0
			' Two cold-end termination types raise the head a fixed 172 above the shared top line;
			' all other types line up with the stem.
			Select Case sensor.ColdEndTermination.Type
				Case ColdEndTermination.Types.Rosemount_644, ColdEndTermination.Types.Rosemount_644_Indicating
					overlapHead = 172
			End Select
			Dim headBox As ImageElement = CreateImageElementFromFile(nidDrawing, "Sensor_Head", headImgPath, prevBlockX, stemY - overlapHead)
			headBox.Height = headImg.Height
			headBox.Width = headImg.Width
			headImg.Dispose()

		End If

		' Result for the caller: the stem body's left edge plus GetStemLeftOffset. Example: stemX
		' 500 with ratio 1 and no offset gives 700; a Fixed bimetal adds 183, giving 883.
		stemLeftEndX = stemX + stemHeadPaddingX + stemPadLeft
	End Sub

	''' <summary>
	''' Extra X added to stemLeftEndX: a fixed 183 for Fixed-style bimetals and 0 in every other
	''' case.
	''' </summary>
	Private Shared Function GetStemLeftOffset(ByVal sensor As ProbeConfiguration) As Integer
		If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			Select Case sensor.Bimetal.ConnectionStyle
				Case Bimetal.ConnectionStyles.Fixed
					Return 183
			End Select
		End If

		Return 0
	End Function

	''' <summary>
	''' Thread overlap between union and stem: 28 only for the three nipple-union attaching types
	''' listed, and 0 for all bimetals.
	''' </summary>
	Private Shared Function GetUnionRightThreadOverlap(ByVal sensor As ProbeConfiguration) As Integer
		If sensor.ProbeType.Family <> ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			Select Case sensor.AttachingDeviceType
				Case ProbeConfiguration.AttachingDeviceTypes.NippleUnion_4InSS, ProbeConfiguration.AttachingDeviceTypes.NippleUnion_6InSS, ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_4In
					Return 28
			End Select
		End If
		Return 0
	End Function

	''' <summary>
	''' Overlap between head and union: 93 for Fixed bimetals and for non-bimetal sensors whose cold
	''' end is anything but BareEnds, otherwise 0. Fixed bimetals have no union, so
	''' GenerateSensorImage never uses their value.
	''' </summary>
	Private Shared Function GetUnionLeftThreadOverlap(ByVal sensor As ProbeConfiguration) As Integer
		If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			Select Case sensor.Bimetal.ConnectionStyle
				Case Bimetal.ConnectionStyles.Fixed
					Return 93
			End Select


		Else
			If sensor.ColdEndTermination.Type <> ColdEndTermination.Types.BareEnds Then Return 93
		End If

		Return 0
	End Function

	''' <summary>
	''' Builds the stem file name by filling one suffix into stem{0}.png. For bimetals the suffix
	''' encodes the connection style and the flanged flag; the MT flag applies only to other
	''' sensors. Example: a compression fitting in a flanged MT well gives stem_comp_flanged_mt.png.
	''' A bimetal style with no Case leaves suffix as Nothing, which String.Format renders as empty,
	''' giving stem.png.
	''' </summary>
	Private Shared Function GetStemImagePath(ByVal sensor As ProbeConfiguration, ByVal forFlangedWell As Boolean, ByVal forThreadedMTWell As Boolean) As String
		Dim stemImgPath As String = "~/common/images/templates/stems/stem{0}.png"

		Dim suffix As String
		Dim isCompressionFitting As Boolean = False
		If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			Select Case sensor.Bimetal.ConnectionStyle
				Case Bimetal.ConnectionStyles.Fixed
					suffix = "_bimetal_fixed" & If(forFlangedWell, "_flanged", String.Empty)

				Case Bimetal.ConnectionStyles.Fixed_UnionNipple, Bimetal.ConnectionStyles.Adjustable, Bimetal.ConnectionStyles.Adjustable_UnionNipple
					' Fixed_UnionNipple maps to "fixed_union_nipple", and both adjustable styles
					' map to "adjust".
					suffix = "_bimetal_" & If(sensor.Bimetal.ConnectionStyle = Bimetal.ConnectionStyles.Fixed_UnionNipple, "fixed_union_nipple", "adjust") & If(forFlangedWell, "_flanged", String.Empty)

			End Select

		Else
			' Compression fittings are recognized by the enum member's name containing
			' "CompressionFitting", so renaming a member changes which image is chosen.
			isCompressionFitting = sensor.AttachingDeviceType.ToString.Contains("CompressionFitting")
			suffix = If(isCompressionFitting, "_comp", String.Empty) & If(forFlangedWell, "_flanged", String.Empty) & If(forThreadedMTWell, "_mt", String.Empty)
		End If

		stemImgPath = String.Format(stemImgPath, suffix)

		Return stemImgPath
	End Function

	''' <summary>
	''' Returns the union image path, or an empty string for Fixed bimetals, which
	''' GenerateSensorImage reads as no union. Non-bimetal names are a device code plus an optional
	''' transition suffix; a spring-loaded device with the lead-wire transition listed below gives
	''' sl_3_C_T.png.
	''' </summary>
	Private Shared Function GetUnionImagePath(ByVal sensor As ProbeConfiguration) As String
		Dim unionImgPath As String = "~/common/images/templates/unions/{0}{1}.png"
		If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			If sensor.Bimetal.ConnectionStyle = Bimetal.ConnectionStyles.Fixed Then
				unionImgPath = String.Empty
			Else
				Dim suffix As String = String.Empty
				Select Case sensor.Bimetal.ConnectionStyle
					Case Bimetal.ConnectionStyles.Fixed_UnionNipple
						suffix = "fixed_union_nipple"
					Case Bimetal.ConnectionStyles.Adjustable
						suffix = "adjust"
					Case Bimetal.ConnectionStyles.Adjustable_UnionNipple
						suffix = "adjust_union_nipple"
				End Select
				' Bimetal union files are "bimetal_" followed by the style, such as
				' bimetal_adjust.png.
				unionImgPath = String.Format(unionImgPath, "bimetal_", suffix)

			End If

		Else
			' Side effect: an Unknown attaching device is rewritten to Spring_Std on the caller's
			' ProbeConfiguration, and the change remains after drawing.
			If sensor.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.Unknown Then sensor.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.Spring_Std
			Dim transition As String = String.Empty
			' Only one lead-wire transition type adds a suffix; every other type uses the plain
			' device image.
			Select Case sensor.LeadWireArmorTransitionType
				Case ProbeConfiguration.LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375
					transition = "_3_C_T"
			End Select
			' An attaching-device type with no Case returns the template with {0}{1} still
			' unfilled.
			Select Case sensor.AttachingDeviceType
				Case ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_SSFerrule, ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule, ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_LavaFerrule, ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_NylonFerrule, ProbeConfiguration.AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule
					unionImgPath = String.Format(unionImgPath, "comp", transition)
				Case ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_4In, ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_6In, ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_4InSS, ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_6InSS
					unionImgPath = String.Format(unionImgPath, "nun", transition)
				Case ProbeConfiguration.AttachingDeviceTypes.Spring_Std, ProbeConfiguration.AttachingDeviceTypes.Spring_Oil, ProbeConfiguration.AttachingDeviceTypes.SpringLoadedThreadedRetainer, ProbeConfiguration.AttachingDeviceTypes.Spring_Bayonet
					unionImgPath = String.Format(unionImgPath, "sl", transition)
				Case ProbeConfiguration.AttachingDeviceTypes.Spring_4InNippleUnion, ProbeConfiguration.AttachingDeviceTypes.Spring_6InNippleUnion, ProbeConfiguration.AttachingDeviceTypes.NippleUnion_4InSS, ProbeConfiguration.AttachingDeviceTypes.NippleUnion_6InSS
					unionImgPath = String.Format(unionImgPath, "nu", transition)
				Case ProbeConfiguration.AttachingDeviceTypes.Welded
					unionImgPath = String.Format(unionImgPath, "nuw", transition)
				Case ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion
					' Custom assemblies pick the code from their assembly type; a type not tested
					' here falls back to "nu".
					If sensor.CustomNippleUnionAssembly.Type = CustomNippleUnionAssembly.Types.NippleUnionNipple Then
						unionImgPath = String.Format(unionImgPath, "nun", transition)
					ElseIf sensor.CustomNippleUnionAssembly.Type = CustomNippleUnionAssembly.Types.NippleUnionWeld Then
						unionImgPath = String.Format(unionImgPath, "nuw", transition)
					ElseIf sensor.CustomNippleUnionAssembly.Type = CustomNippleUnionAssembly.Types.NippleUnionCompression Then
						unionImgPath = String.Format(unionImgPath, "nuc", transition)
					ElseIf sensor.CustomNippleUnionAssembly.Type = CustomNippleUnionAssembly.Types.NippleOnly Then
						unionImgPath = String.Format(unionImgPath, "n", transition)
					Else
						unionImgPath = String.Format(unionImgPath, "nu", transition)
					End If
				Case ProbeConfiguration.AttachingDeviceTypes.Nipple_Union_Nipple_SS_1_16In, ProbeConfiguration.AttachingDeviceTypes.Nipple_Union_Nipple_Brass_1_16In
					unionImgPath = String.Format(unionImgPath, "nun", transition)
				Case ProbeConfiguration.AttachingDeviceTypes.Nipple_Union_2_8in_Brass, ProbeConfiguration.AttachingDeviceTypes.Nipple_Union_2_4in_Brass, ProbeConfiguration.AttachingDeviceTypes.Nipple_Union_2_2in_Brass, ProbeConfiguration.AttachingDeviceTypes.Nipple_Union_3_4in_Brass, ProbeConfiguration.AttachingDeviceTypes.Nipple_Union_1in_Brass
					unionImgPath = String.Format(unionImgPath, "nu", transition)

			End Select

		End If

		Return unionImgPath
	End Function

	''' <summary>
	''' Fills four slots of the head template. For bimetals these are "bimetal_", the dial letter A,
	''' R or L followed by "_3" and a brand suffix, an empty slot, and "_sstag" when tagged; an
	''' unlisted dial style keeps the A default. For other sensors they are the part number returned
	''' for the cold-end type, "_2" for a breakaway chain, "_6UNA34MF" for the ex-union option, and
	''' the tag suffix.
	''' </summary>
	Private Shared Function GetHeadImagePath(ByVal sensor As ProbeConfiguration) As String
		Dim headImgPath As String = "~/common/images/templates/heads/{0}{1}{2}{3}.png"
		If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			Dim prefix As String = "A"
			Select Case sensor.Bimetal.DialStyle
				Case Bimetal.DialStyles.AllAngle
					prefix = "A"
				Case Bimetal.DialStyles.Rear
					prefix = "R"
				Case Bimetal.DialStyles.RightAngle
					prefix = "L"
			End Select
			prefix &= "_3"
			headImgPath = String.Format(headImgPath, "bimetal_", prefix & If(sensor.Bimetal.Brand = Bimetal.Brands.Ashcroft, "_Ashcroft", "_LANDAVEL"), String.Empty, If(sensor.HasTag, "_sstag", String.Empty))

		Else
			' Like GetUnionImagePath, this rewrites an Unknown cold-end type, here to BareEnds, on
			' the caller's object.
			If sensor.ColdEndTermination.Type = ColdEndTermination.Types.Unknown Then sensor.ColdEndTermination.Type = ColdEndTermination.Types.BareEnds
			headImgPath = String.Format(headImgPath, ColdEndTermination.GetLANDAVELPartNumber(sensor.ColdEndTermination.Type), If(sensor.ColdEndTermination.BreakawayChain, "_2", String.Empty), If(sensor.ColdEndTermination.ExUnion, "_6UNA34MF", String.Empty), If(sensor.HasTag, "_sstag", String.Empty))

		End If

		Return headImgPath
	End Function

	''' <summary>
	''' Draws two adjoining boxes at the top right: the revision box at the right edge rightX and
	''' the drawing-number box to its left. Each box is set one borderThickness inside its neighbor
	''' so shared borders coincide: the revision box spans rightX - width + border to rightX +
	''' border.
	''' </summary>
	Public Shared Sub GenerateDrawingNumberBox(ByRef nidDrawing As ImageDraw, landavelDwg As LANDAVELDrawing, ratio As Integer, borderThickness As Integer, strokeColor As Color, fontName As String, rightX As Integer, topY As Integer)
		Dim strokePadding As Integer = 5 * ratio
		Dim textBoxPaddingY As Integer = 2 * ratio
		Dim lineHeight As Integer = 31 * ratio

		Dim revNumberFontSize As Integer = 14 * ratio
		Dim dwgNumberFontSize As Integer = 24 * ratio

		Dim labelFontSize As Integer = 18 * ratio

		Dim rightBlockWidth As Integer = 100 * ratio

		'Revision number block
		Dim revNumberBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "RevisionNumberBox", strokeColor, borderThickness, "Rev:", fontName, labelFontSize, ContentAlignment.TopLeft, CInt(2.75 * lineHeight), rightBlockWidth, (rightX - (rightBlockWidth - borderThickness)), topY - borderThickness)
		revNumberBox.TextPadding.Top = 2 * strokePadding
		revNumberBox.TextPadding.Left = 2 * strokePadding

		' Two-digit revision: 0 or negative gives "00", 7 gives "07", and 12 stays "12".
		Dim revNum As String = If(landavelDwg.RevisionNumber <= 0, "00", If(landavelDwg.RevisionNumber < 10, "0" & landavelDwg.RevisionNumber, landavelDwg.RevisionNumber))
		' The value sits one lineHeight below the box top, under the "Rev:" label, and fills the
		' rest of the height.
		Dim revNumberText As TextElement = CreateTextElement(nidDrawing, "RevisionNumber", revNum, fontName, dwgNumberFontSize, ContentAlignment.MiddleCenter, revNumberBox.Height - lineHeight, revNumberBox.Width - (2 * borderThickness), revNumberBox.X + (2 * strokePadding), revNumberBox.Y + lineHeight)

		'Drawing number block
		Dim unit As Integer = 30 * ratio
		' The width grows with the number of digits in Id: 12345 gives 5 * 30 = 150 with ratio 1.
		' An Id of zero or less uses five units and shows "None".
		Dim dwgNumberBoxWidth As Integer = If(landavelDwg.Id > 0, landavelDwg.Id.ToString().Length * unit, 5 * unit)
		' The box ends one border past the revision box's X, so the two boxes share a border line.
		Dim dwgNumberBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "DrawingNumberBox", strokeColor, borderThickness, "Dwg #:", fontName, labelFontSize, ContentAlignment.TopLeft, revNumberBox.Height, dwgNumberBoxWidth, (revNumberBox.X - (dwgNumberBoxWidth - borderThickness)), revNumberBox.Y)
		dwgNumberBox.TextPadding.Top = 2 * strokePadding
		dwgNumberBox.TextPadding.Left = 2 * strokePadding
		Dim dwgNumber As String = If(landavelDwg.Id > 0, landavelDwg.Id, "None")
		Dim dwgNumberText As TextElement = CreateTextElement(nidDrawing, "DrawingNumber", dwgNumber, fontName, dwgNumberFontSize, ContentAlignment.MiddleCenter, dwgNumberBox.Height - lineHeight, dwgNumberBox.Width - (2 * borderThickness), dwgNumberBox.X + (2 * strokePadding), dwgNumberBox.Y + lineHeight)

	End Sub

	''' <summary>
	''' Draws a header box and, below it, a tag list laid out in columns. The column width comes
	''' from the longest tag unless boxWidth is passed in non-zero. On return, boxWidth holds the
	''' total width of the columns that fit before maxX. lastTagNumberIndex rises by one per drawn
	''' tag from the caller's starting value, so repeated calls keep counting unless the caller
	''' resets it.
	''' </summary>
	Public Shared Sub GenerateTagNumbersBox(ByRef nidDrawing As ImageDraw, tagNumbers As List(Of String), ByRef lastTagNumberIndex As Integer, maxPerColumn As Integer, maxX As Integer, headerText As String, ratio As Integer, ByRef boxWidth As Integer, borderThickness As Integer, strokeColor As Color, headerFillColor As Color, fontName As String, x As Integer, y As Integer, includeSensor As Boolean, sensorIsBimetal As Boolean)
		'1. calculate the longest tag number 
		Dim longestTagNumberLength As Integer = 0 'longest length, used to choose the font
		For Each t In tagNumbers
			' Only the length of the longest tag matters; the widest column is sized for it.
			If t.Length > longestTagNumberLength Then longestTagNumberLength = t.Length
		Next

		Dim strokePadding As Integer = 5 * ratio
		Dim textBoxPaddingY As Integer = 2 * ratio
		Dim lineHeight As Integer = 30 * ratio
		Dim tagNumberFontSize As Integer = 14 * ratio 'default value medium font
		Dim headerFontSize As Integer = 18 * ratio


		Dim charWidth As Integer = 16 * ratio 'define width dependending of the zoom
		Dim maxWidth As Integer = 400 * ratio
		' A header longer than 13 characters raises the minimum column width from 200 to 325 per
		' ratio unit.
		Dim minWidth As Integer = If(headerText.Length > 13, 325, 200) * ratio
		Dim widthCalculated As Integer = charWidth * longestTagNumberLength
		' Example with ratio 1 and a short header, so min 200 and max 400: a 20-character longest
		' tag gives 320, used as is; 10 characters give 160, raised to 200; 30 characters give
		' 480, capped at 400.
		Dim tagNumberBoxWidth As Integer = If(boxWidth = 0, If(widthCalculated < maxWidth And widthCalculated > minWidth, widthCalculated, If(widthCalculated < minWidth, minWidth, maxWidth)), boxWidth)

		'calculate the amount of columns neccesary fo the number of records on the list of tagNumbers
		Dim numberOfColumnsForTagNumbers As Integer = 1 'default the box has only one column
		' Counts the columns needed and keeps the largest number that fits in maxX - x. Example:
		' 25 tags at 10 per column need 3; at 320 wide with 800 available, 2 columns (640) fit and
		' the third (960) ends the loop. An empty list skips the loop and keeps one column.
		For numCol As Integer = 1 To CInt(Math.Ceiling(tagNumbers.Count / maxPerColumn))
			If ((numCol * tagNumberBoxWidth) <= (maxX - x)) Then
				numberOfColumnsForTagNumbers = numCol
			Else
				Exit For
			End If
		Next
		'the box spans every column of tag numbers
		boxWidth = numberOfColumnsForTagNumbers * tagNumberBoxWidth

		' The height fits the fullest column: min(count, maxPerColumn) lines plus padding, so 25
		' tags at 10 per column give 10 * 30 + 5 = 305 with ratio 1.
		Dim tagNumberBoxHeigth As Integer = ((If(tagNumbers.Count >= maxPerColumn, maxPerColumn, tagNumbers.Count)) * lineHeight) + strokePadding
		' The header is one line tall plus two borders and spans every fitted column.
		Dim headerBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "TagNumberBoxHeader", strokeColor, borderThickness, headerText, fontName, headerFontSize, ContentAlignment.MiddleCenter, lineHeight + (2 * borderThickness), boxWidth, x, y)
		headerBox.TextPadding.Top = strokePadding
		headerBox.Fill.BackgroundColor = headerFillColor

		' The list box starts one border above the header's bottom edge so their borders overlap.
		Dim tagNumbersBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "TagNumberBox", strokeColor, borderThickness, String.Empty, String.Empty, 0.0F, ContentAlignment.MiddleCenter, tagNumberBoxHeigth, boxWidth, headerBox.X, headerBox.Y + headerBox.Height - borderThickness)

		' The first row starts just under the header line, and pntY returns here at each new
		' column.
		Dim iniPntY As Integer = y + lineHeight + borderThickness + strokePadding
		Dim pntY As Integer = iniPntY
		Dim columnNumber As Integer = 1
		Dim rowNumber As Integer = 1
		Dim absoluteRowNumber As Integer = 1

		Dim posX As Integer = 0
		Dim posY As Integer = 0

		For Each t As String In tagNumbers

			If includeSensor Then
				' With a sensor included, a well tag containing "tw" but neither "te" nor "ti" is
				' relabeled: "101-TW-5" becomes "101-TE/TW-5", or "101-TI/TW-5" for a bimetal.
				' Only the loop variable changes; the caller's list is untouched.
				If t.ToLower.Contains("tw") And Not (t.ToLower.Contains("te") Or t.ToLower.Contains("ti")) Then
					If sensorIsBimetal Then
						t = Replace(t, "TW", "TI/TW")
						t = Replace(t, "tw", "ti/tw")
					Else
						t = Replace(t, "TW", "TE/TW")
						t = Replace(t, "tw", "te/tw")
					End If
				End If
			End If

			'construct each element
			Dim tagNumber As TextElement

			'validator to change column - row_number
			If rowNumber > maxPerColumn Then
				' A full column moves drawing to the next column and back to the top row.
				columnNumber += 1
				rowNumber = 1
				pntY = iniPntY
			End If

			'sames boxes no more than 5 columns
			If columnNumber > 5 Then
				' Drawing stops after five columns whatever column count was computed above; later
				' tags are neither drawn nor counted in lastTagNumberIndex.
				Exit For
			End If

			' Columns sit one column width plus strokePadding apart, starting from x plus padding.
			posX = x + strokePadding + (columnNumber - 1) * (tagNumberBoxWidth + strokePadding)
			posY = pntY

			'construct elements to drw
			tagNumber = CreateTextElement(nidDrawing, "TagNumber_" & absoluteRowNumber, t, fontName, tagNumberFontSize, ContentAlignment.MiddleLeft, lineHeight, tagNumberBoxWidth, posX, posY)
			' Single-line text, so a tag too long for its column does not wrap.
			tagNumber.Multiline = False
			' The next row starts right below this element, one lineHeight down.
			pntY += tagNumber.Height

			'update values
			absoluteRowNumber += 1
			rowNumber += 1

			'update the last index 
			lastTagNumberIndex += 1
		Next
	End Sub

	''' <summary>
	''' Builds the title block upward from bottomY. It stacks the bottom section (project, audit,
	''' tolerances, contact card), then reference data with the drawing number, then the company
	''' name, and finally the statement image on top. Template images are picked by dpi, for example
	''' statement_300.png for 300. boxWidth is set from the statement image, and boxHeight is added
	''' to, not reset. Each band moves up by its height minus borderThickness so shared borders
	''' overlap.
	''' </summary>
	Public Shared Sub GenerateDrawingInfoBox(ByRef nidDrawing As ImageDraw, ByVal landavelDwg As LANDAVELDrawing, ByVal dpi As Integer, ratio As Integer, ByRef boxWidth As Integer, ByRef boxHeight As Integer, borderThickness As Integer, strokeColor As Color, headerFillColor As Color, fontName As String, x As Integer, bottomY As Integer)
		Dim strokePadding As Integer = 2 * ratio 'stroke, strokeLineAlign change shifts 
		Dim lineHeight As Integer = 26 * ratio
		Dim textBoxPaddingY As Integer = 3 * ratio

		Dim customerFontSize As Integer = 20 * ratio
		Dim customerLabelFontSize As Integer = 18 * ratio

		Dim reportLabel As Integer = 22 * ratio
		Dim fontSize As Integer = 16 * ratio

		' Template files are named after the dpi value, so a dpi with no matching file makes
		' FromFile throw.
		Dim bigImageStatement As String = HttpContext.Current.Server.MapPath("~/common/images/templates/statement_" & dpi & ".png")
		Dim imageStatement As Image = Image.FromFile(bigImageStatement)
		' The statement image's width decides the width of the whole block, so every band follows
		' that template's size.
		boxWidth = imageStatement.Width + (2 * borderThickness)

		Dim bigImageTolerances As String = HttpContext.Current.Server.MapPath("~/common/images/templates/tolerances_" & dpi & ".png")
		Dim imageTolerances As Image = Image.FromFile(bigImageTolerances)
		Dim bigImageCard As String = HttpContext.Current.Server.MapPath("~/common/images/templates/contact_card_" & dpi & ".png")
		Dim imageCard As Image = Image.FromFile(bigImageCard)
		' With ratio 1, lineHeight is 26, so the section is the card height plus 39 plus two
		' borders.
		Dim bottomSectionHeight As Integer = imageCard.Height + Math.Round(1.5 * lineHeight) + (2 * borderThickness)

		' The section's bottom edge sits one border below bottomY, lining up with the frame
		' beneath.
		Dim bottomSectionBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "BottomSectionBox", strokeColor, borderThickness, String.Empty, String.Empty, 0.0F, ContentAlignment.TopCenter, bottomSectionHeight, boxWidth, x, bottomY - (bottomSectionHeight - borderThickness))
		' Shared borders are counted once, hence the subtraction.
		boxHeight = boxHeight + (bottomSectionBox.Height - borderThickness)

		'contact card
		Dim contactCardBoxWidth As Integer = imageCard.Width + (2 * borderThickness)
		' The contact card box is right-aligned in the bottom section.
		Dim contactCardBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "ContactCardBox", strokeColor, borderThickness, String.Empty, String.Empty, 0.0F, ContentAlignment.TopLeft, bottomSectionHeight, contactCardBoxWidth, bottomSectionBox.X + bottomSectionBox.Width - (imageCard.Width + (2 * borderThickness)), bottomSectionBox.Y)
		Dim contactCardImage As ImageElement = CreateImageElementFromFile(nidDrawing, "ContactCardImage", bigImageCard, contactCardBox.X + borderThickness, contactCardBox.Y + borderThickness)

		'NTS 
		Dim notToScaleBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "NotToScaleBox", strokeColor, borderThickness, "Not to Scale", fontName, fontSize, ContentAlignment.MiddleCenter, lineHeight + (2 * borderThickness), CInt(0.4 * imageCard.Width), contactCardBox.X, ((bottomSectionBox.Y + bottomSectionBox.Height) - (lineHeight + (2 * borderThickness))))
		notToScaleBox.TextPadding.Top = textBoxPaddingY

		'revision
		Dim revisionBoxWidth As Integer = CInt(0.4 * imageCard.Width)
		Dim revisionBoxHeigth As Integer = CInt(lineHeight / 2)
		' The revision text is a fixed string anchored in the card box's lower-right corner.
		Dim revisionBox As TextElement = CreateTextElement(nidDrawing, "Revision", "Rev. 10-01-2015", fontName, 10 * ratio, ContentAlignment.MiddleRight, revisionBoxHeigth, revisionBoxWidth, contactCardBox.X + (contactCardBox.Width - (revisionBoxWidth + (2 * borderThickness))), (contactCardBox.Y + contactCardBox.Height - (revisionBoxHeigth + (2 * borderThickness))))


		'fixed width define for the diferent images
		Dim tolerancesBoxWidth As Integer = imageTolerances.Width + (4 * borderThickness)
		' The tolerances box sits directly left of the card box, overlapping it by one border.
		Dim tolerancesBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "TolearancesBox", strokeColor, borderThickness, String.Empty, String.Empty, 0.0F, ContentAlignment.MiddleCenter, bottomSectionBox.Height, tolerancesBoxWidth, contactCardBox.X - (tolerancesBoxWidth - borderThickness), bottomSectionBox.Y)
		Dim tolerancesImageObtained As ImageElement = CreateImageElementFromFile(nidDrawing, "TolearancesImage", bigImageTolerances, tolerancesBox.X + (2 * borderThickness), tolerancesBox.Y + borderThickness + (3 * textBoxPaddingY))

		'audit
		Dim auditInfoBoxWidth As Integer = boxWidth - (tolerancesBoxWidth + contactCardBoxWidth) + (2 * borderThickness)
		' The audit header starts just below the vertical midpoint of the bottom section, and the
		' project name box fills the top half.
		Dim auditHeader As RectangleShapeElement = CreateBoxElement(nidDrawing, "AuditInfoBox", strokeColor, borderThickness, "Generated By", fontName, fontSize, ContentAlignment.MiddleCenter, lineHeight + (2 * borderThickness), auditInfoBoxWidth, bottomSectionBox.X, bottomSectionBox.Y + Math.Round(bottomSectionBox.Height / 2) + borderThickness)
		auditHeader.Fill.BackgroundColor = headerFillColor

		'Date Time Initials
		Dim dateBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "DateBox", strokeColor, strokePadding, "Date", fontName, fontSize, ContentAlignment.TopCenter, auditHeader.Height - borderThickness, Math.Round(auditHeader.Width / 2) - strokePadding, (auditHeader.X) + strokePadding, auditHeader.Y + auditHeader.Height - borderThickness + strokePadding)
		dateBox.TextPadding.Top = textBoxPaddingY
		' Shows the stored drawing date, or today's date when none is stored, as MM/dd/yy; in a
		' custom format the "/" is the current culture's date separator.
		Dim dateValue As TextElement = CreateTextElement(nidDrawing, "Date", If(landavelDwg.DrawingDate.HasValue, landavelDwg.DrawingDate.Value.ToString("MM/dd/yy"), Date.Today.ToString("MM/dd/yy")), fontName, customerLabelFontSize, ContentAlignment.MiddleCenter, lineHeight, dateBox.Width - (2 * borderThickness), dateBox.X + textBoxPaddingY, dateBox.Y + dateBox.Height + (3 * textBoxPaddingY))

		Dim initialsBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "InitialsBox", strokeColor, strokePadding, "Initials", fontName, fontSize, ContentAlignment.TopCenter, dateBox.Height, dateBox.Width + strokePadding, (dateBox.X + dateBox.Width) - strokePadding, dateBox.Y)
		initialsBox.TextPadding.Top = textBoxPaddingY
		Dim initialsValue As TextElement = CreateTextElement(nidDrawing, "Initials", landavelDwg.Initials, fontName, customerLabelFontSize, ContentAlignment.MiddleCenter, lineHeight, initialsBox.Width - (2 * borderThickness), initialsBox.X + textBoxPaddingY, initialsBox.Y + initialsBox.Height + (3 * textBoxPaddingY))

		' The vertical divider between Date and Initials runs from the top of those boxes down
		' through the lower half of the section.
		Dim auditlineV As LineShapeElement = CreateLineElement(nidDrawing, "AuditInfoLine_V", LineOrientation.Vertical, strokeColor, strokePadding, CInt(bottomSectionHeight / 2) - (auditHeader.Height + borderThickness), dateBox.X + dateBox.Width - strokePadding, dateBox.Y)

		'Project Name
		Dim projectNameBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "ProjectNameBox", strokeColor, borderThickness, "Project Name:", fontName, fontSize, ContentAlignment.TopLeft, CInt(bottomSectionHeight / 2) + (2 * borderThickness), auditInfoBoxWidth, bottomSectionBox.X, bottomSectionBox.Y)
		projectNameBox.TextPadding.Top = (2 * textBoxPaddingY)
		projectNameBox.TextPadding.Left = (2 * textBoxPaddingY)
		' The project name wraps inside the box below its label.
		Dim projectNameValue As TextElement = CreateTextElement(nidDrawing, "ProjectName", landavelDwg.ProjectName, fontName, customerLabelFontSize, ContentAlignment.MiddleLeft, projectNameBox.Height - lineHeight, projectNameBox.Width - (2 * borderThickness), projectNameBox.X + (2 * textBoxPaddingY), projectNameBox.Y + lineHeight)
		projectNameValue.Multiline = True

		'Reference Data
		Dim refBoxHeight As Double = Math.Round((bottomSectionBox.Height * 0.6875) - (0.8 * borderThickness))
		' The reference-data band is rounded from 0.6875 of the bottom section minus 0.8 border;
		' the Double result is converted when passed as the integer height.
		Dim refDataBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "ReferenceDataBox", strokeColor, borderThickness, "Reference Data:", fontName, fontSize, ContentAlignment.TopLeft, refBoxHeight, boxWidth - contactCardBoxWidth + borderThickness, bottomSectionBox.X, bottomSectionBox.Y - (refBoxHeight - borderThickness))

		refDataBox.TextPadding.Top = (2 * textBoxPaddingY)
		refDataBox.TextPadding.Left = (2 * textBoxPaddingY)
		' Only bands outside the bottom section add to boxHeight, each less the one border it
		' shares.
		boxHeight = boxHeight + (refDataBox.Height - borderThickness)

		Dim refDataValue As TextElement = CreateTextElement(nidDrawing, "ReferenceData", landavelDwg.ReferenceData, fontName, customerLabelFontSize, ContentAlignment.MiddleLeft, refDataBox.Height * (5 / 6), refDataBox.Width - (2 * borderThickness), refDataBox.X + (2 * textBoxPaddingY), refDataBox.Y + lineHeight)
		refDataValue.Multiline = True

		'Drawing Number
		'-------------------------------------------------------------------------------------------------------------------------------
		Dim drawingNumberBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "DrawingNumberBox", strokeColor, borderThickness, "Drawing #:", fontName, fontSize, ContentAlignment.TopLeft, refDataBox.Height, boxWidth - refDataBox.Width + borderThickness, refDataBox.X + refDataBox.Width - borderThickness, refDataBox.Y)
		drawingNumberBox.TextPadding.Top = (2 * textBoxPaddingY)
		drawingNumberBox.TextPadding.Left = (2 * textBoxPaddingY)

		' The drawing number uses 23/32 of the box width; "Rev" and its value take two more
		' eighths to its right.
		Dim drawingNumberValue As TextElement = CreateTextElement(nidDrawing, "DrawingNumber", landavelDwg.DrawingNumberString, fontName, reportLabel, ContentAlignment.MiddleLeft, CInt(refDataBox.Height * (4 / 6)), CInt(drawingNumberBox.Width * (23 / 32)), drawingNumberBox.X + (2 * textBoxPaddingY), drawingNumberBox.Y + lineHeight + textBoxPaddingY)

		'revision number
		Dim revNumberLabel As TextElement = CreateTextElement(nidDrawing, "RevisionNumberLabel", If(landavelDwg.RevisionNumber >= 0, "Rev", String.Empty), fontName, fontSize, ContentAlignment.MiddleLeft, drawingNumberValue.Height, CInt(drawingNumberBox.Width / 8), drawingNumberValue.X + drawingNumberValue.Width, drawingNumberValue.Y)

		Dim revNumberValue As TextElement = CreateTextElement(nidDrawing, "RevisionNumber", If(landavelDwg.RevisionNumber >= 0, landavelDwg.RevisionNumber, String.Empty), fontName, customerFontSize, ContentAlignment.MiddleLeft, drawingNumberValue.Height, revNumberLabel.Width, revNumberLabel.X + revNumberLabel.Width, revNumberLabel.Y)

		'customerNameBox
		Dim customerNameBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "CustomerNameBox", strokeColor, borderThickness, "Company Name:", fontName, fontSize, ContentAlignment.TopLeft, (bottomSectionBox.Height * 3 / 8), boxWidth, refDataBox.X, refDataBox.Y - (Math.Round(bottomSectionBox.Height * 3 / 8) - borderThickness))
		customerNameBox.TextPadding.Top = (2 * textBoxPaddingY)
		customerNameBox.TextPadding.Left = (2 * textBoxPaddingY)
		boxHeight = boxHeight + (customerNameBox.Height - borderThickness)
		' The company name is indented from the bottom section's X, not from its own box, which
		' has the same X.
		Dim customerNameValue As TextElement = CreateTextElement(nidDrawing, "CompanyName", landavelDwg.CompanyName, fontName, customerFontSize, ContentAlignment.MiddleLeft, CInt(customerNameBox.Height * (4 / 6)), customerNameBox.Width - (2 * borderThickness), bottomSectionBox.X + textBoxPaddingY, customerNameBox.Y + lineHeight)

		'--------------------------------------------------------------------

		'statement box
		Dim statementBoxHeight As Integer = imageStatement.Height + (4 * borderThickness)
		' The statement box is the top band; its full height is added because no band above it
		' shares a border.
		Dim statementBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "StatementBox", strokeColor, borderThickness, String.Empty, String.Empty, 0.0F, ContentAlignment.MiddleCenter, statementBoxHeight, boxWidth, bottomSectionBox.X, customerNameBox.Y - (statementBoxHeight - borderThickness))
		boxHeight = boxHeight + statementBox.Height
		Dim finalStatementImage As ImageElement = CreateImageElementFromFile(nidDrawing, "StatementImage", bigImageStatement, statementBox.X + borderThickness, statementBox.Y + (2 * borderThickness))
		' The templates are disposed only after all layout math is done, since the elements load
		' them again by path.
		imageStatement.Dispose()
		imageTolerances.Dispose()
		imageCard.Dispose()
	End Sub

	''' <summary>
	''' Draws the thermowell data table upward from bottomY: seven row frames, a header, vertical
	''' dividers, then label and value text pairs. boxWidth is read, not changed, and sets a column
	''' grid in twelfths. boxHeight grows from the caller's value and then sizes the dividers, so a
	''' non-zero value passed in also lengthens them.
	''' </summary>
	Public Shared Sub GenerateThermowellInfoBox(ByRef nidDrawing As ImageDraw, ByVal landavelDwg As LANDAVELDrawing, ByVal dpi As Integer, ratio As Integer, ByRef boxWidth As Integer, ByRef boxHeight As Integer, borderThickness As Integer, strokeColor As Color, headerFillColor As Color, fontName As String, x As Integer, bottomY As Integer, twConfig As ThermowellDesignConfiguration)
		Dim strokePadding As Integer = 2 * ratio

		' The row height includes the border and twice the stroke padding: ratio 1 with a 2-pixel
		' border gives 26 + 2 + 4 = 32.
		Dim lineHeight As Integer = (26 * ratio) + borderThickness + (2 * strokePadding)
		Dim textBoxPaddingY As Integer = 3 * ratio

		Dim headerFontSize As Integer = 20 * ratio
		Dim labelFontSize As Integer = 18 * ratio
		Dim dataFontSize As Integer = 16 * ratio

		Dim caseLabelFontSize As Integer = 14 * ratio
		Dim rowHeight As Integer = lineHeight

		' The division yields a Double that is rounded on assignment: boxWidth 1000 gives 83.33,
		' which becomes 83, so labelColX = x + 166 - 2 with ratio 1.
		Dim labelColWidth As Integer = boxWidth / 12
		Dim labelColX As Integer = x + (2 * labelColWidth) - strokePadding

		'rows
		Dim dataRow7 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox7", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, rowHeight + strokePadding, boxWidth, x, bottomY - rowHeight)
		boxHeight += dataRow7.Height - strokePadding

		Dim dataRow6 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox6", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow7.Height, dataRow7.Width, dataRow7.X, dataRow7.Y - rowHeight + strokePadding)
		boxHeight += dataRow6.Height - strokePadding

		Dim dataRow5 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox5", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow6.Height, dataRow6.Width, dataRow6.X, dataRow6.Y - rowHeight + strokePadding)
		boxHeight += dataRow5.Height - strokePadding

		Dim dataRow4 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox4", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow5.Height, dataRow5.Width, dataRow5.X, dataRow5.Y - rowHeight + strokePadding)
		boxHeight += dataRow4.Height - strokePadding

		Dim dataRow3 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox3", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow4.Height, dataRow4.Width, dataRow4.X, dataRow4.Y - rowHeight + strokePadding)
		boxHeight += dataRow3.Height - strokePadding

		Dim dataRow2 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox2", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow3.Height, dataRow3.Width, dataRow3.X, dataRow3.Y - rowHeight + strokePadding)
		boxHeight += dataRow2.Height - strokePadding

		Dim dataRow1 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox1", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow2.Height, dataRow2.Width, dataRow2.X, dataRow2.Y - rowHeight + strokePadding)
		boxHeight += dataRow1.Height - strokePadding

		' The header is widened by strokePadding on both sides so its thicker border encloses the
		' row frames.
		Dim headerBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "HeaderBox_Thermowellwell", strokeColor, borderThickness, "Thermowell", fontName, headerFontSize, ContentAlignment.TopCenter, dataRow2.Height, dataRow1.Width + (2 * strokePadding), x - strokePadding, dataRow1.Y - rowHeight + strokePadding)
		headerBox.TextPadding.Top = 2 * textBoxPaddingY
		headerBox.Fill.BackgroundColor = headerFillColor
		boxHeight += headerBox.Height - strokePadding

		'lines for labels
		Dim twLabelLineV As LineShapeElement = CreateLineElement(nidDrawing, "ThermowellLabelLine_V", LineOrientation.Vertical, strokeColor, strokePadding, boxHeight - (headerBox.Height + (3 * strokePadding)), labelColX, headerBox.Y + headerBox.Height - borderThickness)
		Dim twLabelLineV2 As LineShapeElement = CreateLineElement(nidDrawing, "ThermowellLabelLine_V2", LineOrientation.Vertical, strokeColor, strokePadding, twLabelLineV.Height - (3 * rowHeight) + strokePadding, twLabelLineV.X + labelColWidth - strokePadding, twLabelLineV.Y + rowHeight)
		Dim twLabelLineV3 As LineShapeElement = CreateLineElement(nidDrawing, "ThermowellLabelLine_V3", LineOrientation.Vertical, strokeColor, strokePadding, twLabelLineV2.Height, twLabelLineV2.X + (2 * labelColWidth) - strokePadding, twLabelLineV2.Y)
		Dim twLabelLineV4 As LineShapeElement = CreateLineElement(nidDrawing, "ThermowellLabelLine_V4", LineOrientation.Vertical, strokeColor, strokePadding, twLabelLineV.Height - (2 * rowHeight), twLabelLineV3.X + labelColWidth - strokePadding, twLabelLineV.Y)
		Dim twLabelLineV5 As LineShapeElement = CreateLineElement(nidDrawing, "ThermowellLabelLine_V5", LineOrientation.Vertical, strokeColor, strokePadding, twLabelLineV4.Height, twLabelLineV4.X + (2 * labelColWidth) - strokePadding, twLabelLineV.Y)


		'row7
		Dim labelFlange As RectangleShapeElement = CreateBoxElement(nidDrawing, "FlangeLabelBox", strokeColor, strokePadding, "Flange Only", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, (2 * rowHeight) - strokePadding, labelColWidth * 2, twLabelLineV4.X, headerBox.Y + headerBox.Height + (3 * rowHeight) - ((2 * strokePadding) + borderThickness))
		labelFlange.Font.Bold = True
		labelFlange.TextPadding.Top = textBoxPaddingY
		labelFlange.Fill.BackgroundColor = headerFillColor

		' The frame fills the width from V5 to the header's right edge and reuses the label's
		' height.
		Dim flangeStack As RectangleShapeElement = CreateBoxElement(nidDrawing, "FlangeLabelBox", strokeColor, strokePadding, String.Empty, fontName, 0.0F, ContentAlignment.MiddleCenter, labelFlange.Height, headerBox.Width - (twLabelLineV5.X - headerBox.X) - strokePadding, labelFlange.X + labelFlange.Width - strokePadding, labelFlange.Y)


		'row6
		Dim labelConnType As TextElement = CreateTextElement(nidDrawing, "ConnectionTypeLabel", "Connection Type", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV.X - headerBox.X, headerBox.X + strokePadding, headerBox.Y + headerBox.Height - strokePadding)
		labelConnType.Font.Bold = True

		' The connection type and the plug-and-chain yes/no share one line spanning V to V5.
		Dim valueConnType As TextElement = CreateTextElement(nidDrawing, "ConnectionType", ProcessConnection.GetTypeString(twConfig.ProcessConnection.Type) & "; Plug/Chain: " & twConfig.IncludePlugAndChainYesNo, fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV5.X - twLabelLineV.X, twLabelLineV.X, labelConnType.Y)

		'row5
		Dim labelShank As TextElement = CreateTextElement(nidDrawing, "ShankStyleLabel", "Shank Style", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV.X - headerBox.X, headerBox.X + strokePadding, labelConnType.Y + labelConnType.Height - strokePadding)
		labelShank.Font.Bold = True
		Dim valueShank As TextElement = CreateTextElement(nidDrawing, "ShankStyle", twConfig.ShankStyleString, fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV2.X - twLabelLineV.X, twLabelLineV.X, labelShank.Y)

		'row4
		Dim labelInsertionDepth As TextElement = CreateTextElement(nidDrawing, "InsetionDepthLabel", "Insert. Depth (U)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV.X - headerBox.X, headerBox.X + strokePadding, labelShank.Y + labelShank.Height - strokePadding)
		labelInsertionDepth.Font.Bold = True
		Dim valueInsertionDepth As TextElement = CreateTextElement(nidDrawing, "InsertionDepth", twConfig.GetDimensionString(twConfig.InsertionDepth), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV2.X - twLabelLineV.X, twLabelLineV.X, labelInsertionDepth.Y)

		'row3;
		Dim labelRootOD As TextElement = CreateTextElement(nidDrawing, "RootDiameterLabel", "Root OD (Q)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV.X - headerBox.X, headerBox.X + strokePadding, labelInsertionDepth.Y + labelInsertionDepth.Height - strokePadding)
		labelRootOD.Font.Bold = True
		Dim valueRootOD As TextElement = CreateTextElement(nidDrawing, "RootDiameter", twConfig.GetDimensionString(twConfig.RootDiameter), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV2.X - twLabelLineV.X, twLabelLineV.X, labelRootOD.Y)

		'row2
		Dim labelTipOD As TextElement = CreateTextElement(nidDrawing, "TipDiameterLabel", "Tip OD (B)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV.X - headerBox.X, headerBox.X + strokePadding, labelRootOD.Y + labelRootOD.Height - strokePadding)
		labelTipOD.Font.Bold = True
		Dim valueTipOD As TextElement = CreateTextElement(nidDrawing, "TipDiameter", twConfig.GetDimensionString(twConfig.TipDiameter), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV2.X - twLabelLineV.X, twLabelLineV.X, labelTipOD.Y)

		'row1
		Dim labelPartNumber As TextElement = CreateTextElement(nidDrawing, "LANDAVELPartNumberLabel", "LANDAVEL Part #", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV.X - headerBox.X, headerBox.X + strokePadding, labelTipOD.Y + labelTipOD.Height - strokePadding)
		labelPartNumber.Font.Bold = True
		' The part number and note span from the divider to the right edge and may wrap.
		Dim valuePartNumber As TextElement = CreateTextElement(nidDrawing, "LANDAVELPartNumber", twConfig.LANDAVELPartNumber, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelPartNumber.Width, twLabelLineV.X + textBoxPaddingY, labelPartNumber.Y)
		valuePartNumber.Multiline = True

		Dim labelNote As TextElement = CreateTextElement(nidDrawing, "TWNoteLabel", "Note", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV.X - headerBox.X, headerBox.X + strokePadding, labelPartNumber.Y + labelPartNumber.Height - strokePadding)
		labelNote.Font.Bold = True
		Dim valueNote As TextElement = CreateTextElement(nidDrawing, "TWNote", twConfig.Note, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelNote.Width, twLabelLineV.X + textBoxPaddingY, labelNote.Y)
		valueNote.Multiline = True

		'row7 after the column divinsion
		Dim labelBore As TextElement = CreateTextElement(nidDrawing, "BoreDiameterLabel", "Bore Dia. (d)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV5.X - twLabelLineV3.X, twLabelLineV3.X, labelFlange.Y)
		labelBore.Font.Bold = True
		Dim valueBore As TextElement = CreateTextElement(nidDrawing, "BoreDiameter", twConfig.GetDimensionString(twConfig.BoreSize), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV4.X - twLabelLineV3.X, twLabelLineV3.X, labelBore.Y)

		'row6
		Dim labelLag As TextElement = CreateTextElement(nidDrawing, "LagExtensionLabel", "Lag Ext. (T)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV3.X - twLabelLineV.X, twLabelLineV.X, labelBore.Y + labelBore.Height - strokePadding)
		labelLag.Font.Bold = True
		Dim valueLag As TextElement = CreateTextElement(nidDrawing, "LagExtension", twConfig.GetDimensionString(twConfig.LagExtension, "None"), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV4.X - twLabelLineV3.X, twLabelLineV3.X, labelLag.Y)

		'row5
		Dim labelTipThick As TextElement = CreateTextElement(nidDrawing, "TipThicknessLabel", "Tip Thickness (t)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV4.X - twLabelLineV.X, twLabelLineV.X, labelLag.Y + labelLag.Height - strokePadding)
		labelTipThick.Font.Bold = True
		Dim valueTipThick As TextElement = CreateTextElement(nidDrawing, "TipThickness", twConfig.GetDimensionString(twConfig.TipThickness), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV3.X - twLabelLineV4.X, twLabelLineV4.X, labelTipThick.Y)

		'row4
		Dim labelStepLength As TextElement = CreateTextElement(nidDrawing, "StepLengthLabel", "Step Length (Ls)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV4.X - twLabelLineV.X, twLabelLineV.X, labelTipThick.Y + labelTipThick.Height - strokePadding)
		labelStepLength.Font.Bold = True
		Dim valueStepLength As TextElement = CreateTextElement(nidDrawing, "StepLength", twConfig.GetDimensionString(twConfig.StepLength, "N/A"), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV3.X - twLabelLineV4.X, twLabelLineV4.X, labelStepLength.Y)

		'row3
		Dim labelMaterial As TextElement = CreateTextElement(nidDrawing, "MaterialLabel", "Material", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV5.X - twLabelLineV4.X, twLabelLineV4.X, labelConnType.Y)
		labelMaterial.Font.Bold = True
		' Values in this column share the flange frame's width, so they line up with the flange
		' text.
		Dim valueMaterial As TextElement = CreateTextElement(nidDrawing, "Material", twConfig.ThermowellMaterial.Name, fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, flangeStack.Width, twLabelLineV5.X, labelMaterial.Y)

		'row2
		Dim labelInICPN As TextElement = CreateTextElement(nidDrawing, "InstrumentConnectionLabel", "Instr. Conn. (I.C.)", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV5.X - twLabelLineV4.X, twLabelLineV4.X, labelMaterial.Y + labelMaterial.Height - strokePadding)
		labelInICPN.Font.Bold = True
		Dim valueInICPN As TextElement = CreateTextElement(nidDrawing, "InstrumentConnection", twConfig.InternalConnectionTypeString, fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, valueMaterial.Width, twLabelLineV5.X, labelInICPN.Y)

		'row 1
		Dim labelProcessCPN As TextElement = CreateTextElement(nidDrawing, "ProcessConnectionLabel", "Process Conn. Size", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, twLabelLineV5.X - twLabelLineV4.X, twLabelLineV4.X, labelInICPN.Y + labelInICPN.Height - strokePadding)
		labelProcessCPN.Font.Bold = True
		' Flanged wells show the flange size; other wells show the connection size with "(Std)"
		' removed. An MT thread type adds the thread length followed by "(TL)", and that test
		' reads the thread settings whatever the connection type.
		Dim valueProcessCPN As TextElement = CreateTextElement(nidDrawing, "ProcessConnectionSize", If(twConfig.ProcessConnection.Type <> ProcessConnection.ProcessConnectionTypes.Flanged, twConfig.ProcessConnection.SizeString(String.Empty).Replace("(Std)", String.Empty), twConfig.Flange.SizeString) & If(twConfig.Thread.ThreadType = ThreadProperties.ThreadTypes.MT, "; " & twConfig.GetDimensionString(twConfig.Thread.ThreadLength, 3) & " (TL) ", String.Empty), fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, flangeStack.Width, twLabelLineV5.X, labelProcessCPN.Y)

		If twConfig.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged Then
			With twConfig.Flange
				' The flange summary joins size, rating, facing and material, adding the weld
				' options only when they are set, and is drawn in the frame beside "Flange Only".
				Dim flangeInfo As String = .SizeString & ", " & FlangeProperties.GetRatingString(.Rating) & ", " & FlangeProperties.GetFacingString(.Facing) & ", " & .Material.Name & If(.FullPenetrationWeld, ", Full Pen Weld", String.Empty) & If(.NDEWeldInspection, ", NDE Weld Inspect.", String.Empty)
				Dim flangeValue As TextElement = CreateTextElement(nidDrawing, "FlangeInfo", flangeInfo, fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, flangeStack.Height, flangeStack.Width, flangeStack.X, flangeStack.Y)
				flangeValue.Multiline = True
			End With
		End If
	End Sub

	''' <summary>
	''' Draws the sensor data table like GenerateThermowellInfoBox, but with six rows: four specific
	''' to bimetal thermometers or to other probes, then shared part-number and note rows. Each
	''' label is placed from the previous label's Y, and lastRowLabel marks where the family rows
	''' end so the shared rows continue below it.
	''' </summary>
	Public Shared Sub GenerateSensorInfoBox(ByRef nidDrawing As ImageDraw, ByVal landavelDwg As LANDAVELDrawing, ByVal dpi As Integer, ratio As Integer, ByRef boxWidth As Integer, ByRef boxHeight As Integer, borderThickness As Integer, strokeColor As Color, headerFillColor As Color, fontName As String, x As Integer, bottomY As Integer, sensor As ProbeConfiguration, sensorLength As Double)
		Dim lastRowLabel As TextElement = Nothing
		Dim strokePadding As Integer = 2 * ratio

		Dim lineHeight As Integer = (26 * ratio) + borderThickness + (2 * strokePadding)
		Dim textBoxPaddingY As Integer = 3 * ratio

		Dim headerFontSize As Integer = 20 * ratio
		Dim labelFontSize As Integer = 18 * ratio
		Dim dataFontSize As Integer = 16 * ratio

		Dim caseLabelFontSize As Integer = 14 * ratio
		Dim rowHeight As Integer = lineHeight

		Dim labelColWidth As Integer = boxWidth / 12
		Dim labelColX As Integer = x + (2 * labelColWidth) - strokePadding

		'rows
		Dim dataRow6 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox6", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, rowHeight + strokePadding, boxWidth, x, bottomY - rowHeight)
		boxHeight += dataRow6.Height - strokePadding

		Dim dataRow5 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox5", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, rowHeight + strokePadding, boxWidth, x, dataRow6.Y - rowHeight + strokePadding)
		boxHeight += dataRow5.Height - strokePadding

		Dim dataRow4 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox4", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow5.Height, dataRow5.Width, dataRow5.X, dataRow5.Y - rowHeight + strokePadding)
		boxHeight += dataRow4.Height - strokePadding

		Dim dataRow3 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox3", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow4.Height, dataRow4.Width, dataRow4.X, dataRow4.Y - rowHeight + strokePadding)
		boxHeight += dataRow3.Height - strokePadding

		Dim dataRow2 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox2", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow3.Height, dataRow3.Width, dataRow3.X, dataRow3.Y - rowHeight + strokePadding)
		boxHeight += dataRow2.Height - strokePadding

		Dim dataRow1 As RectangleShapeElement = CreateBoxElement(nidDrawing, "RowBox1", strokeColor, strokePadding, String.Empty, String.Empty, 0.0, ContentAlignment.TopCenter, dataRow2.Height, dataRow2.Width, dataRow2.X, dataRow2.Y - rowHeight + strokePadding)
		boxHeight += dataRow1.Height - strokePadding

		' The header names the family: bimetals get their own title, and all other probes share
		' "Sensor".
		Dim headerBoxText As String = If(sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal, "Bimetal Thermometer", "Sensor")

		Dim headerBox As RectangleShapeElement = CreateBoxElement(nidDrawing, "HeaderBox_Sensor", strokeColor, borderThickness, headerBoxText, fontName, labelFontSize, ContentAlignment.TopCenter, dataRow2.Height, dataRow1.Width + (2 * strokePadding), x - strokePadding, dataRow1.Y - rowHeight + strokePadding)
		headerBox.TextPadding.Top = 2 * textBoxPaddingY
		headerBox.Fill.BackgroundColor = headerFillColor
		boxHeight += headerBox.Height - strokePadding

		'lines for labels
		Dim labelLineV As LineShapeElement = CreateLineElement(nidDrawing, "SensorLabelLine_V", LineOrientation.Vertical, strokeColor, strokePadding, boxHeight - (headerBox.Height + (2 * strokePadding)), labelColX, headerBox.Y + headerBox.Height - borderThickness)
		If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal Then
			Dim bm As Bimetal = sensor.Bimetal


			'row6
			Dim labelBrand As TextElement = CreateTextElement(nidDrawing, "BrandLabel", "Brand", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, headerBox.Y + headerBox.Height - strokePadding)
			labelBrand.Font.Bold = True

			Dim valueBrand As String = Bimetal.GetBrandString(bm)
			Dim valueBrandStr As TextElement = CreateTextElement(nidDrawing, "Brand", valueBrand, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelBrand.Width, labelLineV.X + textBoxPaddingY, labelBrand.Y)

			'row5
			Dim labelDial As TextElement = CreateTextElement(nidDrawing, "DialLabel", "Dial", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, labelBrand.Y + labelBrand.Height - strokePadding)
			labelDial.Font.Bold = True

			Dim valueDial As String = String.Empty
			' Dial text is the style and size, followed by "; Options: " and the set dial options
			' joined by ", " only when at least one is set.
			valueDial = "Style: " & Bimetal.GetDialStyleObject(bm.DialStyle, bm.Brand).Name
			valueDial &= "; Size: " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, bm.DialSize)
			Dim dialOptions As New List(Of String)()
			' bm(option) reads a Boolean flag through the Bimetal type's default indexed property.
			If bm(Bimetal.Options.DualScale) Then dialOptions.Add(Bimetal.GetOptionObject(Bimetal.Options.DualScale).Name)
			If bm(Bimetal.Options.DialMarking) Then dialOptions.Add(Bimetal.GetOptionObject(Bimetal.Options.DialMarking).Name)
			If bm(Bimetal.Options.AcrylicWindow) Then dialOptions.Add(Bimetal.GetOptionObject(Bimetal.Options.AcrylicWindow).Name)
			If bm(Bimetal.Options.SafetyGlass) Then dialOptions.Add(Bimetal.GetOptionObject(Bimetal.Options.SafetyGlass).Name)
			If dialOptions.Count > 0 Then valueDial &= "; Options: " & TextUtil.JoinFromListOfString(dialOptions, ", ")
			Dim valueDialStr As TextElement = CreateTextElement(nidDrawing, "Dial", valueDial, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelBrand.Width, labelLineV.X + textBoxPaddingY, labelDial.Y)

			'row4
			Dim labelStemConst As TextElement = CreateTextElement(nidDrawing, "BMConstructionLabel", "Construction", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, labelDial.Y + labelDial.Height - strokePadding)
			labelStemConst.Font.Bold = True

			Dim valueStemConst As String = "Connection Style: " & Bimetal.GetConnectionStyleObject(bm.ConnectionStyle).Name
			' Stem length uses the sensor's display unit standard, while the dial size above is
			' always shown in English units.
			valueStemConst &= "; Stem Length: " & EngineeringUtil.GetDimensionString(sensor.DisplayUnitStandard, bm.StemLength)

			If bm(Bimetal.Options.Stem_375) Then valueStemConst &= "; " & Bimetal.GetOptionObject(Bimetal.Options.Stem_375).Name & " Dia."
			If bm(Bimetal.Options.Material_316SS) Then valueStemConst &= "; Material: " & Bimetal.GetOptionObject(Bimetal.Options.Material_316SS).Name

			Dim stemConstOptions As New List(Of String)()
			If bm(Bimetal.Options.SiliconeFree) Then stemConstOptions.Add(Bimetal.GetOptionObject(Bimetal.Options.SiliconeFree).Name)
			If bm(Bimetal.Options.SiliconeLiquidFilled) Then stemConstOptions.Add(Bimetal.GetOptionObject(Bimetal.Options.SiliconeLiquidFilled).Name)
			If stemConstOptions.Count > 0 Then valueStemConst &= "; Options: " & TextUtil.JoinFromListOfString(stemConstOptions, ", ")


			' Value cells are as wide as the header minus the label column and start just right of
			' the divider.
			Dim valueStemConstStr As TextElement = CreateTextElement(nidDrawing, "BMConstruction", valueStemConst, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelBrand.Width, labelLineV.X + textBoxPaddingY, labelStemConst.Y)

			'row3
			Dim labelTempUnits As TextElement = CreateTextElement(nidDrawing, "BMTempLabel", "Temp Units", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, labelStemConst.Y + labelStemConst.Height - strokePadding)
			labelTempUnits.Font.Bold = True

			Dim valueTempUnits = Bimetal.GetMeasurementUnitTypeObject(bm.MeasurementUnitType).Name
			' The label reads "Range(s)" when a dual scale is set.
			valueTempUnits &= "; Range" & If(bm(Bimetal.Options.DualScale), "(s)", String.Empty) & ": " & bm.TempRange
			Dim valueTempUnitsStr As TextElement = CreateTextElement(nidDrawing, "BMTemp", valueTempUnits, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelBrand.Width, labelLineV.X + textBoxPaddingY, labelTempUnits.Y)

			lastRowLabel = labelTempUnits

		Else
			'row6 sensor
			Dim labelSensor As TextElement = CreateTextElement(nidDrawing, "SensorLabel", "Sensor", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, headerBox.Y + headerBox.Height - strokePadding)
			labelSensor.Font.Bold = True
			Dim sensorValue As String = String.Empty
			' TC sensors list type, element, junction and error limits; every other non-bimetal
			' family is described as an RTD.
			If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.TC Then
				sensorValue &= "Thermocouple"
				sensorValue &= ", " & sensor.ProbeType.Name
				sensorValue &= ", " & ProbeConfiguration.GetElementTypeString(sensor.ElementType) & " Element"
				sensorValue &= ", " & ProbeConfiguration.GetTCMeasuringJunctionTypeString(sensor.TCMeasuringJunctionType)
				sensorValue &= ", " & ProbeConfiguration.GetTCLimitsOfErrorTypeString(sensor.TCLimitsOfErrorType) & " Limits [ASTM E230-11]"
			Else
				sensorValue &= "RTD, Pt 100 Ohm"
				sensorValue &= ", " & ProbeConfiguration.GetRTDWireConfigurationString(sensor.RTDWireConfigurationType)
				sensorValue &= ", " & ProbeConfiguration.GetElementTypeString(sensor.ElementType) & " Element"
				sensorValue &= ", " & ProbeConfiguration.GetRTDToleranceString(sensor.RTDTolerance) & " [IEC 60751; 2008]"
			End If
			Dim sensorValueStr As TextElement = CreateTextElement(nidDrawing, "Sensor", sensorValue, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelSensor.Width, labelLineV.X + textBoxPaddingY, labelSensor.Y)

			'row5 head
			Dim labelHead As TextElement = CreateTextElement(nidDrawing, "HeadLabel", "Head", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, labelSensor.Y + labelSensor.Height - strokePadding)
			labelHead.Font.Bold = True
			Dim etType As ColdEndTermination.Types = sensor.ColdEndTermination.Type
			' The enclosure note comes first with no separator, followed by housing, material,
			' cover, class and conduit size. A count above one adds " (xN)", such as " (x2)".
			Dim headValue As String = ColdEndTermination.GetEnclosureNoteString(etType)
			Dim signalSideConnectionCount As Integer = ColdEndTermination.GetSignalSideConnectionCount(etType)
			headValue &= ColdEndTermination.GetHousingTypeString(ColdEndTermination.GetHousingType(etType))
			headValue &= ", " & ColdEndTermination.GetEnclosureMaterialString(etType)
			headValue &= ", " & ColdEndTermination.GetCoverStyleString(ColdEndTermination.GetCoverStyle(etType))
			headValue &= ", " & ColdEndTermination.GetEnclosureClassString(etType)
			headValue &= ", " & ColdEndTermination.GetSignalSideConnectionSizeString(etType) & " Conduit Conn." & If(signalSideConnectionCount > 1, " (x" & signalSideConnectionCount & ")", String.Empty)
			Dim headValueStr As TextElement = CreateTextElement(nidDrawing, "Head", headValue, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelHead.Width, labelLineV.X + textBoxPaddingY, labelHead.Y)

			'row4 attaching device
			Dim labelAD As TextElement = CreateTextElement(nidDrawing, "AttachingDeviceLabel", "Attaching Device", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, labelHead.Y + labelHead.Height - strokePadding)
			labelAD.Font.Bold = True

			' Custom nipple-union assemblies take their description, material and length from the
			' assembly; other devices use lookups on the device type.
			Dim adIsSpringLoaded As Boolean = ProbeConfiguration.GetAttachingDeviceSpringLoading(sensor.AttachingDeviceType, sensor.CustomNippleUnionAssembly.Type)
			Dim adValue As String = If(adIsSpringLoaded, "Spring Loaded, ", String.Empty)
			adValue &= If(sensor.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion, sensor.CustomNippleUnionAssembly.TypeDescription(), ProbeConfiguration.GetAttachingDeviceTypeString(sensor.AttachingDeviceType))
			adValue &= ", " & If(sensor.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion, sensor.CustomNippleUnionAssembly.Material.Name, ProbeConfiguration.GetAttachingDeviceMaterial(sensor.AttachingDeviceType).Name)
			If sensor.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion Then
				adValue &= ", " & EngineeringUtil.GetDimensionString(sensor.DisplayUnitStandard, sensor.CustomNippleUnionAssembly.Length, 4) & " Len."
			Else
				adValue &= ", " & ProbeConfiguration.GetAttachingDeviceLengthString(sensor.AttachingDeviceType) & " Len."
			End If
			' An NPT size of zero or less is shown as 0.5 formatted as a fraction, followed by a
			' double-quote inch mark and " NPT".
			adValue &= ", " & EngineeringUtil.FormatAsFraction(If(sensor.ProcessNPTSize > 0.0, sensor.ProcessNPTSize, 0.5)) & Chr(34) & " NPT"

			Dim adValueStr As TextElement = CreateTextElement(nidDrawing, "AttachingDevice", adValue, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelAD.Width, labelLineV.X + textBoxPaddingY, labelAD.Y)

			'row3 Construction
			Dim labelSensorConst As TextElement = CreateTextElement(nidDrawing, "ProbeConstructionLabel", "Probe Construct.", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, labelAD.Y + labelAD.Height - strokePadding)
			labelSensorConst.Font.Bold = True

			Dim sensorConstValue As String = String.Empty
			' RTD construction, insulator and maximum tip temperature come first. MaxTempAtTip's
			' Second value is shown with " C" for metric, and First with " F" otherwise.
			If sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.RTD Then
				sensorConstValue &= ProbeConfiguration.GetRTDElementConstructionString(sensor.RTDElementConstructionType) & " Constr."
				sensorConstValue &= ", Insul. " & ProbeConfiguration.GetRTDInsulatorMaterialStringNoFormat(sensor.RTDElementConstructionType, sensor.MaxTempAtTip)
				sensorConstValue &= ", Max at Tip: " & If(sensor.DisplayUnitStandard = EngineeringUtil.UnitStandards.Metric, sensor.MaxTempAtTip.Second, sensor.MaxTempAtTip.First) & If(sensor.DisplayUnitStandard = EngineeringUtil.UnitStandards.Metric, " C", " F")
				sensorConstValue &= ", "
			End If
			sensorConstValue &= ProbeConfiguration.GetSheathMaterialString(sensor.SheathMaterial, sensor.SheathMaterialOther)
			' Metric display gives each dimension in metric with the English value in parentheses;
			' English display gives English only. The 36.0 coated-lead length is added only for
			' the one lead-wire transition tested.
			If sensor.DisplayUnitStandard = EngineeringUtil.UnitStandards.Metric Then
				sensorConstValue &= ", " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.Metric, sensor.Diameter, 3) & " (" & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, sensor.Diameter, 3) & ") OD"
				sensorConstValue &= ", " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.Metric, sensorLength, 3) & " (" & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, sensorLength, 3) & ") Probe Lgth"
				Select Case sensor.LeadWireArmorTransitionType
					Case ProbeConfiguration.LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375
						sensorConstValue &= ", " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.Metric, 36.0, 3) & " (" & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, 36.0, 3) & ") coated flex protected leads"
				End Select
			Else
				sensorConstValue &= ", " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, sensor.Diameter, 3) & " OD"
				sensorConstValue &= ", " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, sensorLength, 3) & " Probe Lgth"
				Select Case sensor.LeadWireArmorTransitionType
					Case ProbeConfiguration.LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375
						sensorConstValue &= ", " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, 36.0, 3) & " coated flex protected leads"
				End Select
			End If
			Dim sensorConstValueStr As TextElement = CreateTextElement(nidDrawing, "ProbeConstruction", sensorConstValue, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelSensorConst.Width, labelLineV.X + textBoxPaddingY, labelSensorConst.Y)

			' lastRowLabel is set in both branches, so the shared rows below always have a row to
			' follow.
			lastRowLabel = labelSensorConst

		End If

		'common ones
		'sensor LANDAVEL Part number
		Dim labelJMSPN As String = If(sensor.ProbeType.Family = ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal And sensor.Bimetal.Brand = Bimetal.Brands.Ashcroft, "Part #", "LANDAVEL Part #")
		' Placed one row below the last family row, less the shared stroke.
		Dim labelAsLANDAVELPartNumber As TextElement = CreateTextElement(nidDrawing, "SensorLANDAVELPartNumberLabel", labelJMSPN, fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, lastRowLabel.Y + lastRowLabel.Height - strokePadding)
		labelAsLANDAVELPartNumber.Font.Bold = True

		Dim prefix As String = sensor.LANDAVELPartNumber
		Dim aux As String = sensor.GetAttributeString("InternalLANDAVELPartNumber")
		' An X is appended only when the part number equals the InternalLANDAVELPartNumber
		' attribute, that attribute is not empty, and the sensor has a note. Example: "ABC1"
		' becomes "ABC1X".
		If aux = prefix And Not String.IsNullOrEmpty(aux) Then
			If Not String.IsNullOrEmpty(sensor.Note) Then prefix = prefix & "X"
		End If

		' The part number may wrap within the value column.
		Dim landavelPartNumber As TextElement = CreateTextElement(nidDrawing, "SensorLANDAVELPartNumber", prefix, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, headerBox.Width - labelAsLANDAVELPartNumber.Width, labelLineV.X + textBoxPaddingY, labelAsLANDAVELPartNumber.Y)
		landavelPartNumber.Multiline = True

		'Sensor notes
		Dim notesLabel As TextElement = CreateTextElement(nidDrawing, "SensorNoteLabel", "Note", fontName, caseLabelFontSize, ContentAlignment.MiddleCenter, rowHeight, labelLineV.X - headerBox.X, headerBox.X + strokePadding, labelAsLANDAVELPartNumber.Y + labelAsLANDAVELPartNumber.Height - strokePadding)
		notesLabel.Font.Bold = True

		' The note reuses the part number's width and may also wrap.
		Dim notesText As TextElement = CreateTextElement(nidDrawing, "SensorNote", sensor.Note, fontName, caseLabelFontSize, ContentAlignment.MiddleLeft, rowHeight, landavelPartNumber.Width, labelLineV.X + textBoxPaddingY, notesLabel.Y)
		notesText.Multiline = True

	End Sub

#End Region

End Class
