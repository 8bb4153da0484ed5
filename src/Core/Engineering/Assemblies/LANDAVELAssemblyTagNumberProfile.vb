' Extends an assembly child with fifteen fixed tag-number slots, each holding a TagNumber created
' along with the object. The slot properties read and replace these instances. Three read-only
' views scan the slots in order 1 to 15: the non-empty names, those names joined into one string,
' and the TagNumber objects themselves. The name views and the object view filter differently, so
' a whitespace-only name appears in one but not in the other.
Imports LANDAVEL.Apps
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies

Public Class LANDAVELAssemblyTagNumberProfile
    Inherits LANDAVELAssemblyChild
    ''' <summary>
    ''' Every slot is created up front, so a new profile reports no tags until a Name is set,
    ''' instead of holding Nothing.
    ''' </summary>
    Private _tn1 As New TagNumber
    Private _tn2 As New TagNumber
    Private _tn3 As New TagNumber
    Private _tn4 As New TagNumber
    Private _tn5 As New TagNumber
    Private _tn6 As New TagNumber
    Private _tn7 As New TagNumber
    Private _tn8 As New TagNumber
    Private _tn9 As New TagNumber
    Private _tn10 As New TagNumber
    Private _tn11 As New TagNumber
    Private _tn12 As New TagNumber
    Private _tn13 As New TagNumber
    Private _tn14 As New TagNumber
    Private _tn15 As New TagNumber

    ''' <summary>
    ''' Each setter swaps the whole slot instance. The views read the fields directly, so a
    ''' replacement shows on the next read. The other fourteen slot properties follow the same
    ''' pattern.
    ''' </summary>
    Public Property TagNumber1 As TagNumber
        Get
            Return _tn1
        End Get
        Set(ByVal value As TagNumber)
            _tn1 = value
        End Set
    End Property
    Public Property TagNumber2 As TagNumber
        Get
            Return _tn2
        End Get
        Set(ByVal value As TagNumber)
            _tn2 = value
        End Set
    End Property
    Public Property TagNumber3 As TagNumber
        Get
            Return _tn3
        End Get
        Set(ByVal value As TagNumber)
            _tn3 = value
        End Set
    End Property
    Public Property TagNumber4 As TagNumber
        Get
            Return _tn4
        End Get
        Set(ByVal value As TagNumber)
            _tn4 = value
        End Set
    End Property
    Public Property TagNumber5 As TagNumber
        Get
            Return _tn5
        End Get
        Set(ByVal value As TagNumber)
            _tn5 = value
        End Set
    End Property
    Public Property TagNumber6 As TagNumber
        Get
            Return _tn6
        End Get
        Set(ByVal value As TagNumber)
            _tn6 = value
        End Set
    End Property
    Public Property TagNumber7 As TagNumber
        Get
            Return _tn7
        End Get
        Set(ByVal value As TagNumber)
            _tn7 = value
        End Set
    End Property
    Public Property TagNumber8 As TagNumber
        Get
            Return _tn8
        End Get
        Set(ByVal value As TagNumber)
            _tn8 = value
        End Set
    End Property
    Public Property TagNumber9 As TagNumber
        Get
            Return _tn9
        End Get
        Set(ByVal value As TagNumber)
            _tn9 = value
        End Set
    End Property
    Public Property TagNumber10 As TagNumber
        Get
            Return _tn10
        End Get
        Set(ByVal value As TagNumber)
            _tn10 = value
        End Set
    End Property
    Public Property TagNumber11 As TagNumber
        Get
            Return _tn11
        End Get
        Set(ByVal value As TagNumber)
            _tn11 = value
        End Set
    End Property
    Public Property TagNumber12 As TagNumber
        Get
            Return _tn12
        End Get
        Set(ByVal value As TagNumber)
            _tn12 = value
        End Set
    End Property
    Public Property TagNumber13 As TagNumber
        Get
            Return _tn13
        End Get
        Set(ByVal value As TagNumber)
            _tn13 = value
        End Set
    End Property
    Public Property TagNumber14 As TagNumber
        Get
            Return _tn14
        End Get
        Set(ByVal value As TagNumber)
            _tn14 = value
        End Set
    End Property
    Public Property TagNumber15 As TagNumber
        Get
            Return _tn15
        End Get
        Set(ByVal value As TagNumber)
            _tn15 = value
        End Set
    End Property

    ''' <summary>
    ''' Scans slots 1 to 15 and keeps each Name that is neither Nothing nor empty, without trimming,
    ''' so a name made only of spaces is kept. For example, slot 1 = T1, slot 2 empty and slot 3 =
    ''' T3 give T1, T3, with the gap closed up.
    ''' </summary>
    Public ReadOnly Property TagNumbers As List(Of String)
        Get
            Dim items As New List(Of String)
            With Me
                If Not String.IsNullOrEmpty(._tn1.Name) Then items.Add(._tn1.Name)
                If Not String.IsNullOrEmpty(._tn2.Name) Then items.Add(._tn2.Name)
                If Not String.IsNullOrEmpty(._tn3.Name) Then items.Add(._tn3.Name)
                If Not String.IsNullOrEmpty(._tn4.Name) Then items.Add(._tn4.Name)
                If Not String.IsNullOrEmpty(._tn5.Name) Then items.Add(._tn5.Name)
                If Not String.IsNullOrEmpty(._tn6.Name) Then items.Add(._tn6.Name)
                If Not String.IsNullOrEmpty(._tn7.Name) Then items.Add(._tn7.Name)
                If Not String.IsNullOrEmpty(._tn8.Name) Then items.Add(._tn8.Name)
                If Not String.IsNullOrEmpty(._tn9.Name) Then items.Add(._tn9.Name)
                If Not String.IsNullOrEmpty(._tn10.Name) Then items.Add(._tn10.Name)
                If Not String.IsNullOrEmpty(._tn11.Name) Then items.Add(._tn11.Name)
                If Not String.IsNullOrEmpty(._tn12.Name) Then items.Add(._tn12.Name)
                If Not String.IsNullOrEmpty(._tn13.Name) Then items.Add(._tn13.Name)
                If Not String.IsNullOrEmpty(._tn14.Name) Then items.Add(._tn14.Name)
                If Not String.IsNullOrEmpty(._tn15.Name) Then items.Add(._tn15.Name)
            End With
            Return items
        End Get
    End Property
    ''' <summary>
    ''' Joins TagNumbers with a comma and a space, so the example above gives "T1, T3".
    ''' </summary>
    Public ReadOnly Property TagNumberString As String
        Get
            Return TextUtil.JoinFromListOfString(TagNumbers, ", ")
        End Get
    End Property
    ''' <summary>
    ''' Uses the same slot order, but each Name is trimmed before the test, so a whitespace-only
    ''' name is dropped here while TagNumbers keeps it. The list holds the slot instances
    ''' themselves, not copies.
    ''' </summary>
    Public ReadOnly Property TagNumberObjects As List(Of TagNumber)
        Get
            Dim items As New List(Of TagNumber)
            With Me
                If Not String.IsNullOrEmpty(Trim(._tn1.Name)) Then items.Add(._tn1)
                If Not String.IsNullOrEmpty(Trim(._tn2.Name)) Then items.Add(._tn2)
                If Not String.IsNullOrEmpty(Trim(._tn3.Name)) Then items.Add(._tn3)
                If Not String.IsNullOrEmpty(Trim(._tn4.Name)) Then items.Add(._tn4)
                If Not String.IsNullOrEmpty(Trim(._tn5.Name)) Then items.Add(._tn5)
                If Not String.IsNullOrEmpty(Trim(._tn6.Name)) Then items.Add(._tn6)
                If Not String.IsNullOrEmpty(Trim(._tn7.Name)) Then items.Add(._tn7)
                If Not String.IsNullOrEmpty(Trim(._tn8.Name)) Then items.Add(._tn8)
                If Not String.IsNullOrEmpty(Trim(._tn9.Name)) Then items.Add(._tn9)
                If Not String.IsNullOrEmpty(Trim(._tn10.Name)) Then items.Add(._tn10)
                If Not String.IsNullOrEmpty(Trim(._tn11.Name)) Then items.Add(._tn11)
                If Not String.IsNullOrEmpty(Trim(._tn12.Name)) Then items.Add(._tn12)
                If Not String.IsNullOrEmpty(Trim(._tn13.Name)) Then items.Add(._tn13)
                If Not String.IsNullOrEmpty(Trim(._tn14.Name)) Then items.Add(._tn14)
                If Not String.IsNullOrEmpty(Trim(._tn15.Name)) Then items.Add(._tn15)
            End With
            Return items
        End Get
    End Property
    ''' <summary>
    ''' Ids are strings here; each constructor chains down to the (id, name) overload, which passes
    ''' both values to the base class.
    ''' </summary>
    Public Sub New()
        Me.New(String.Empty)
    End Sub
    Public Sub New(ByVal id As String)
        Me.New(id, String.Empty)
    End Sub
    Public Sub New(ByVal id As String, ByVal name As String)
        MyBase.New(id, name)
    End Sub

End Class

End Namespace
