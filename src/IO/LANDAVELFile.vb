Option Strict On

Imports Shenker.Library
Imports Shenker.Library.IO
Imports Shenker.Library.Utilities

Imports LANDAVEL.Apps.Common.Core.Member

Namespace IO
	''' <summary>
	''' A file record that carries the same audit fields as BusinessObject and can also be tied to a
	''' user through UserId.
	''' </summary>
	<Serializable()>
	Public Class LANDAVELFile
		Inherits GenericFile
		Implements Core.Member.IMemberChild
		Implements IBusinessObject

#Region "Fields"

		Private _path As String
		Private _userId As String

		Private _isDeleted As Boolean
		Private _createdWhen As Nullable(Of Date)
		Private _createdBy As GenericObject
		Private _updatedWhen As Nullable(Of Date)
		Private _updatedBy As GenericObject

#End Region

#Region "Properties"

		Public Property FilePath As String
			Get
				Return _path
			End Get
			Set(value As String)
				_path = value
			End Set
		End Property

		Public Property UserId As String Implements Core.Member.IMemberChild.UserId
			Get
				Return _userId
			End Get
			Set(value As String)
				_userId = value
			End Set
		End Property


		''' <summary>
		''' IsDeleted is a tag that saves on unnecessary deletion of records in the database that should not be removed.  This tracks a "virtual delete"
		''' </summary>
		Public Property IsDeleted As Boolean Implements IBusinessObject.IsDeleted
			Get
				Return _isDeleted
			End Get
			Set(value As Boolean)
				_isDeleted = value
			End Set
		End Property

		''' <summary>
		''' Denotes when the object was created in the system.  Usually this is when the object is inserted into the database.
		''' </summary>
		Public Property CreatedWhen As Nullable(Of DateTime) Implements IBusinessObject.CreatedWhen
			Get
				Return _createdWhen
			End Get
			Set(value As Nullable(Of DateTime))
				_createdWhen = value
			End Set
		End Property
		''' <summary>
		''' CreatedWhen and UpdatedWhen are taken as UTC, since these properties convert from UTC.
		''' </summary>
		Public ReadOnly Property CreatedWhenEST As Nullable(Of DateTime) Implements IBusinessObject.CreatedWhenEST
			Get
				Return DateUtil.UTCToEasternTimezone(_createdWhen)
			End Get
		End Property

		''' <summary>
		''' The "Created By" lets the system know who created the actual object.  This could be the same as the user id in the user object or different (could be delegated).
		''' </summary>
		Public Property CreatedBy As GenericObject Implements IBusinessObject.CreatedBy
			Get
				Return _createdBy
			End Get
			Set(value As GenericObject)
				_createdBy = value
			End Set
		End Property


		''' <summary>
		''' Denotes when the object was updated in the system.  Usually this is when the object gets updated in the database.
		''' </summary>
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

		''' <summary>
		''' The "Updated By" lets the system know who updated the actual object.  This could be the same as the user id in the user object or different (could be delegated).
		''' </summary>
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
				' Falls back to the creation time until the file is first updated.
				Return If(_updatedWhen Is Nothing, _createdWhen, _updatedWhen)
			End Get
		End Property
		Public ReadOnly Property ModifiedWhenEST As Nullable(Of DateTime) Implements IBusinessObject.ModifiedWhenEST
			Get
				Return DateUtil.UTCToEasternTimezone(Me.ModifiedWhen)
			End Get
		End Property

		Public Overridable ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject Implements IBusinessObject.ObjectGraph
			Get
				Return Me.ObjectGraph(String.Empty)
			End Get
		End Property

		Public Overridable ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject Implements IBusinessObject.ObjectGraph
			Get
				' Always returns an empty JObject, whatever the prefix, so no file properties
				' reach the JSON.
				Dim lJSON As New Newtonsoft.Json.Linq.JObject

				Return lJSON
			End Get
		End Property

		Public Overridable Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject) Implements IBusinessObject.FillFromObjectGraph
			Me.FillFromObjectGraph(jObj, String.Empty)
		End Sub
		''' <summary>
		''' Does nothing. Filling from JSON leaves the file unchanged.
		''' </summary>
		Public Overridable Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String) Implements IBusinessObject.FillFromObjectGraph
		End Sub

		Public ReadOnly Property MimeType As String
			Get
				Return MyBase.FileType.MimeType
			End Get
		End Property

		''' <summary>
		''' Gets the Argument string to pass to other functions that require the properties of the object to contruct the file object
		''' </summary>
		Public ReadOnly Property ArgsString As String
			Get
				' Consumers that split this string depend on this order: Id, FullName,
				' FileExtension, MimeType. The separator is whatever JoinFromListOfString uses.
				Dim lArgs As New List(Of String)
				lArgs.Add(Me.Id)
				lArgs.Add(MyBase.FullName)
				lArgs.Add(MyBase.FileExtension)
				lArgs.Add(MyBase.FileType.MimeType)
				Return TextUtil.JoinFromListOfString(lArgs)
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New()
			Me.New(String.Empty)
		End Sub
		Public Sub New(id As String)
			Me.New(id, String.Empty, String.Empty)
		End Sub
		Public Sub New(id As String, path As String)
			' This overload passes an empty name and puts the path in third position.
			Me.New(id, String.Empty, path)
		End Sub
		Public Sub New(id As String, name As String, path As String)
			MyBase.New(id, name, path)
			_path = path

			' CreatedBy and UpdatedBy start as empty objects rather than Nothing, so their members
			' can be read on a fresh instance.
			_createdBy = New GenericObject

			_updatedBy = New GenericObject

		End Sub

#End Region

#Region "Methods"
#End Region

	End Class
End Namespace
