Option Strict On

Imports System.Xml.Serialization
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Member

''' <summary>
''' Represents a custom Business Object for the LANDAVEL framework.  It contains metadata that builds on the IBusinessObject class.
''' </summary>
<Serializable(),
 XmlRoot(ElementName:="ObjectBase")>
Public Class BusinessObject
   Inherits GenericObject
	Implements IBusinessObject
	Implements Core.Member.IMemberChild

#Region "Fields"

	''' <summary>
	''' CreatedWhen and UpdatedWhen are taken as UTC, since the EST properties convert them from
	''' UTC.
	''' </summary>
	Private _createdWhen As Nullable(Of Date)
	Private _createdBy As GenericObject
	Private _updatedWhen As Nullable(Of Date)
	Private _updatedBy As GenericObject
	Private _isDeleted As Boolean
	Private _userId As String
	Private _notes As String

#End Region

#Region "Properties"

	Public Property CreatedWhen As Nullable(Of DateTime) Implements IBusinessObject.CreatedWhen
		Get
			Return _createdWhen
		End Get
		Set(value As Nullable(Of DateTime))
			_createdWhen = value
		End Set
	End Property
	Public ReadOnly Property CreatedWhenEST As Nullable(Of DateTime) Implements IBusinessObject.CreatedWhenEST
		Get
			Return DateUtil.UTCToEasternTimezone(_createdWhen)
		End Get
	End Property
	Public Property CreatedBy As GenericObject Implements IBusinessObject.CreatedBy
		Get
			Return _createdBy
		End Get
		Set(value As GenericObject)
			_createdBy = value
		End Set
	End Property

	Public Property UpdatedWhen As Nullable(Of DateTime) Implements IBusinessObject.UpdatedWhen
		Get
			Return _updatedWhen
		End Get
		Set(value As Nullable(Of DateTime))
			_updatedWhen = value
		End Set
	End Property
	Public ReadOnly Property UpdatedWhenEST As Nullable(Of DateTime) Implements IBusinessObject.UpdatedWhenEST
		Get
			Return DateUtil.UTCToEasternTimezone(_updatedWhen)
		End Get
	End Property
	Public Property UpdatedBy As GenericObject Implements IBusinessObject.UpdatedBy
		Get
			Return _updatedBy
		End Get
		Set(value As GenericObject)
			_updatedBy = value
		End Set
	End Property

	Public Overridable ReadOnly Property ModifiedWhen As Nullable(Of DateTime) Implements IBusinessObject.ModifiedWhen
		Get
			' Falls back to the creation time until the object is first updated. It is Nothing
			' only when both are unset.
			Return If(_updatedWhen Is Nothing, _createdWhen, _updatedWhen)
		End Get
	End Property
	Public ReadOnly Property ModifiedWhenEST As Nullable(Of DateTime) Implements IBusinessObject.ModifiedWhenEST
		Get
			Return DateUtil.UTCToEasternTimezone(Me.ModifiedWhen)
		End Get
	End Property

	Public Property IsDeleted As Boolean Implements IBusinessObject.IsDeleted
		Get
			Return _isDeleted
		End Get
		Set(value As Boolean)
			_isDeleted = value
		End Set
	End Property

	Public Overridable ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject Implements IBusinessObject.ObjectGraph
		Get
			Return Me.ObjectGraph(String.Empty)
		End Get
	End Property

	''' <summary>
	''' The prefix lets several objects share one JObject. For example, prefix "Owner" writes
	''' "OwnerId", "OwnerName", "OwnerTypeClass" and "OwnerUserId". Null values are written as
	''' empty strings, so every key is always present.
	''' </summary>
	Public Overridable ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject Implements IBusinessObject.ObjectGraph
		Get
			Dim lJSON As New Newtonsoft.Json.Linq.JObject

			' Numeric ids go out as JSON numbers, so a reader sees 42 rather than "42".
			' Anything else goes out as a string.
			If IsNumeric(Me.Id) Then
				lJSON.Item(keyPrefix + "Id") = TextUtil.ParseInt(Me.Id)
			Else
				lJSON.Item(keyPrefix + "Id") = If(Me.Id, String.Empty)
			End If
			' TypeClass is written for readers of the JSON only. FillFromObjectGraph does not
			' read it back.
			lJSON.Item(keyPrefix + "TypeClass") = Me.GetType.ToString
			lJSON.Item(keyPrefix + "Name") = If(Me.Name, String.Empty)
			lJSON.Item(keyPrefix + "UserId") = If(_userId, String.Empty)

			Return lJSON
		End Get
	End Property

	Public Overridable Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject) Implements IBusinessObject.FillFromObjectGraph
		Me.FillFromObjectGraph(jObj, String.Empty)
	End Sub
	''' <summary>
	''' The prefix must match the one used when the graph was written. Overrides in derived
	''' types are expected to call this to restore the base keys.
	''' </summary>
	Public Overridable Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String) Implements IBusinessObject.FillFromObjectGraph
		' Id is trimmed and defaults to an empty string when the key is missing.
		Me.Id = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Id", String.Empty))
		Me.Name = AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Name")
		UserId = AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "UserId")

	End Sub


	''' <summary>
	''' Gets or sets the User ID who ultimately is tied to the BO.
	''' </summary>
	Public Property UserId() As String Implements Core.Member.IMemberChild.UserId
		Get
			Return _userId
		End Get
		Set(value As String)
			_userId = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets a notes field
	''' </summary>
	Public Property Notes As String
		Get
			Return _notes
		End Get
		Set(value As String)
			_notes = value
		End Set
	End Property

#End Region

#Region "Constructors"

	Public Sub New()
		Me.New(String.Empty, String.Empty)
	End Sub
	Public Sub New(id As String)
		Me.New(id, String.Empty)
	End Sub
	Public Sub New(id As String, name As String)
		MyBase.New(id, name)

		' CreatedBy and UpdatedBy start as empty objects rather than Nothing, so their members
		' can be read on a fresh instance.
		_createdBy = New GenericObject

		_updatedBy = New GenericObject

	End Sub

#End Region

End Class

''' <summary>
''' Shared helpers that map file extensions to image formats and MIME types, and resize or scale
''' images.
''' </summary>
Public NotInheritable Class ImageHelper

	''' <summary>
	''' Gets the file format of the image.
	''' </summary>
	''' <param name="extension">A string containing the file extension.</param>
	''' <returns>A value that could be associated with System.Drawing.Imaging.ImageFormat format.
	''' </returns>
	Public Shared Function GetImageFormat(ByVal extension As String) As System.Drawing.Imaging.ImageFormat
		' The match is exact and case-sensitive and needs the leading dot. ".JPG" or "jpg"
		' returns Nothing.
		Select Case extension
			Case ".bmp"
				Return System.Drawing.Imaging.ImageFormat.Bmp
			Case ".gif"
				Return System.Drawing.Imaging.ImageFormat.Gif
			Case ".jpg", ".jpe", ".jpeg"
				Return System.Drawing.Imaging.ImageFormat.Jpeg
			Case ".png"
				Return System.Drawing.Imaging.ImageFormat.Png
			Case ".tif", ".tiff"
				Return System.Drawing.Imaging.ImageFormat.Tiff
			Case Else
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' Same matching rule as GetImageFormat. Unknown extensions give an empty string.
	''' </summary>
	Public Shared Function GetMimeType(ByVal extension As String) As String
		Select Case extension
			Case ".bmp"
				Return "image/bmp"
			Case ".gif"
				Return "image/gif"
			Case ".jpg", ".jpe", ".jpeg"
				Return "image/jpeg"
			Case ".png"
				Return "image/png"
			Case ".tif", ".tiff"
				Return "image/tiff"
			Case Else
				Return String.Empty
		End Select
	End Function

	''' <summary>
	''' Gets the System.Drawing.Image from a stream
	''' </summary>
	''' <param name="inputStream">A System.IO.Stream to convert to System.Drawing.Image</param>
	''' <returns>A System.Drawing.Image of the input Stream</returns>
	Public Shared Function GetImageFromStream(ByVal inputStream As System.IO.Stream) As System.Drawing.Image
		' GDI+ needs the stream to stay open for as long as the returned image is used.
		Return System.Drawing.Image.FromStream(inputStream)
	End Function

	''' <summary>
	''' Gets the image dimensions by Width x Height
	''' </summary>
	''' <param name="img">Input System.Drawing.Image</param>
	''' <returns>A System.Web.UI.Pair of the width and height of the given image</returns>
	Public Shared Function GetImageSize(ByVal img As System.Drawing.Image) As System.Web.UI.Pair
		Return New System.Web.UI.Pair(img.Size.Width, img.Size.Height)
	End Function

	''' <summary>
	''' Gets the image dimensions by Width x Height
	''' </summary>
	''' <param name="inputStream">A System.IO.Stream of the image</param>
	''' <returns>A System.Web.UI.Pair of the width and height of the given image</returns>
	Public Shared Function GetImageSizeFromStream(ByVal inputStream As System.IO.Stream) As System.Web.UI.Pair
		Using img As System.Drawing.Image = GetImageFromStream(inputStream)
			Return GetImageSize(img)
		End Using
	End Function

	''' <summary>
	''' Gets an image from a Stream that is resized to the given width and height, keeping the aspect ratio
	''' of the original image.
	''' </summary>
	''' <param name="newWidth">The new width of the image in pixels.</param>
	''' <param name="newHeight">The new height of the image in pixels.</param>
	''' <param name="inputStream">The System.IO.Stream to create the image from.</param>
	''' <param name="imageFormat">The format of the image.</param>
	''' <returns>System.Drawing.Image object</returns>
	Public Shared Function GetAlteredImage(
 ByVal newWidth As Integer, ByVal newHeight As Integer,
 ByVal inputStream As System.IO.Stream,
 ByVal imageFormat As System.Drawing.Imaging.ImageFormat) As System.Drawing.Image
		Return GetAlteredImage(newWidth, newHeight, inputStream, imageFormat, True)
	End Function

	''' <summary>
	''' Gets an image from a Stream that is resized to the given width and height. Unless the aspect ratio is kept,
	''' this will distort the aspect ratio of the original image.
	''' </summary>
	''' <param name="newWidth">The new width of the image in pixels.</param>
	''' <param name="newHeight">The new height of the image in pixels.</param>
	''' <param name="inputStream">The System.IO.Stream to create the image from.</param>
	''' <param name="imageFormat">The format of the image.</param>
	''' <param name="KeepAspectRatio">A Boolean determining if the aspect ratio of the original image should be kept.</param>
	''' <returns>System.Drawing.Image object</returns>
	Public Shared Function GetAlteredImage(
 ByVal newWidth As Integer, ByVal newHeight As Integer,
 ByVal inputStream As System.IO.Stream,
 ByVal imageFormat As System.Drawing.Imaging.ImageFormat,
 ByVal KeepAspectRatio As Boolean) As System.Drawing.Image
		' Reading Length needs a seekable stream. An empty stream returns Nothing without
		' reading.
		If inputStream.Length > 0 Then
			Dim imgOriginal As System.Drawing.Image = System.Drawing.Image.FromStream(inputStream)
			Return GetAlteredImage(newWidth, newHeight, imgOriginal, imageFormat, KeepAspectRatio)
		Else
			Return Nothing
		End If
	End Function

	Public Shared Function GetAlteredImage(
 ByVal newWidth As Integer, ByVal newHeight As Integer,
 ByVal imgOriginal As System.Drawing.Image,
 ByVal imageFormat As System.Drawing.Imaging.ImageFormat,
 ByVal KeepAspectRatio As Boolean) As System.Drawing.Image
		' Resizing approach as discussed at http://stackoverflow.com/questions/1940581/c-sharp-image-resizing-to-different-size-while-preserving-aspect-ratio
		If imgOriginal IsNot Nothing Then
			' When neither size is positive, the original is returned untouched and not
			' disposed. On every other path the original is disposed below, so callers must
			' not use it after this call.
			If newWidth > 0 Or newHeight > 0 Then
				Dim handler As System.Drawing.Bitmap = Nothing
				Dim graphic As System.Drawing.Graphics = Nothing
				Dim memStream As New System.IO.MemoryStream
				Dim imgNew As System.Drawing.Image = CType(imgOriginal.Clone, System.Drawing.Image)
				Try
					Dim lNewHeight As Integer = newHeight
					Dim lNewWidth As Integer = newWidth
					' When the requested size already equals the original size, nothing is
					' drawn and a clone of the original is returned.
					If imgOriginal.Size.Height <> newHeight Or imgOriginal.Size.Width <> newWidth Then

						If KeepAspectRatio Then
							' The result fits inside the requested box. For example, with
							' 800x600 and width 400, height becomes floor(400*600/800) = 300.
							' If a height of 200 was also given, width shrinks to
							' floor(400*200/300) = 266 and height becomes 200.
							If newWidth > 0 Then
								' In VB, "/" on two Integers yields a Double, so the ratio is
								' not truncated before Math.Floor.
								lNewHeight = CType(Math.Floor(newWidth * (imgOriginal.Size.Height / imgOriginal.Size.Width)), Integer)
								lNewWidth = newWidth
								If newHeight < lNewHeight And newHeight > 0 Then
									lNewWidth = CType(Math.Floor(CType(lNewWidth * newHeight, Double) / CType(lNewHeight, Double)), Integer)
									lNewHeight = newHeight
								End If
							ElseIf newHeight > 0 Then
								lNewHeight = newHeight
								lNewWidth = CType(Math.Floor(newHeight * (imgOriginal.Size.Width / imgOriginal.Size.Height)), Integer)
								If newWidth < lNewWidth And newWidth > 0 Then
									lNewHeight = CType(Math.Floor(CType(lNewHeight * newWidth, Double) / CType(lNewWidth, Double)), Integer)
									lNewWidth = newWidth
								End If
							End If
						End If

						' Without KeepAspectRatio the requested sizes are used as given.
						' Bitmap rejects a zero or negative size, and that exception lands in
						' the Catch below.
						imgNew.Dispose()
						imgNew = New System.Drawing.Bitmap(lNewWidth, lNewHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
						graphic = System.Drawing.Graphics.FromImage(imgNew)

						Using graphic
							With graphic
								.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
								.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
								.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighSpeed
								.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighSpeed
							End With
							Dim imageAttribute As New System.Drawing.Imaging.ImageAttributes
							Using imageAttribute
								With imageAttribute
									' TileFlipXY mirrors edge pixels when the filter samples
									' past the border, so the result does not get a faint
									' transparent or dark rim.
									.SetWrapMode(Drawing.Drawing2D.WrapMode.TileFlipXY)
								End With

								graphic.DrawImage(imgOriginal,
											  New System.Drawing.Rectangle(0, 0, lNewWidth, lNewHeight),
											  0,
											  0,
											  imgOriginal.Width,
											  imgOriginal.Height, System.Drawing.GraphicsUnit.Pixel, imageAttribute)
							End Using
						End Using
					End If
				Catch ex As Exception
					' Any failure during resizing returns an unscaled clone of the original.
					' Only the size of the result shows that scaling did not happen.
					imgNew = CType(imgOriginal.Clone, System.Drawing.Image)
				Finally
					If graphic IsNot Nothing Then
						graphic.Dispose()
					End If
					If handler IsNot Nothing Then
						handler.Dispose()
					End If
					' The original is disposed here, after every clone of it has been taken.
					imgOriginal.Dispose()
					memStream.Close()
				End Try
				' The caller owns the returned image.
				Return imgNew
			Else
				Return imgOriginal
			End If
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Gets the scaled Image.
	''' </summary>
	''' <param name="imgOriginal">The System.Drawing.Image to be scaled.</param>
	''' <param name="scaleFactor">The value to determine the increase or decrease in the size of the image.</param>
	''' <param name="imageFormat">The format of the image.</param>
	''' <returns>System.Drawing.Image object</returns>
	Public Shared Function GetScaledImage(ByVal imgOriginal As System.Drawing.Image,
	 ByVal scaleFactor As Double,
	 ByVal imageFormat As System.Drawing.Imaging.ImageFormat) As System.Drawing.Image
		If scaleFactor <> 1 Then
			' Both sides use the same factor: 0.5 on 800x600 gives 400x300. A factor of
			' exactly 1 returns the same instance undisposed. A factor of zero or below makes
			' both sizes non-positive, so the original also comes back undisposed.
			Return GetAlteredImage(CInt(Math.Floor(scaleFactor * imgOriginal.Width)), CInt(Math.Floor(scaleFactor * imgOriginal.Height)), imgOriginal, imageFormat, True)
		Else
			Return imgOriginal
		End If
	End Function

End Class
