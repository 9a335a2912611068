Imports System.Reflection
Imports System.ComponentModel


Public Module _enum

    ''' <summary>
    ''' Looks up the enum member's field by name and returns its DescriptionAttribute text, or the
    ''' plain member name when there is none. The value must be a single named member: a combined
    ''' flags value or an undefined number has no field of that name, so GetField returns Nothing.
    ''' </summary>
    Public Function ndToString(ByVal en As [Enum]) As String

        Dim fi As FieldInfo = en.GetType.GetField(en.ToString)
        Dim attr As DescriptionAttribute = Attribute.GetCustomAttribute(fi, GetType(DescriptionAttribute))
        If IsNothing(attr) Then
            Return en.ToString
        Else
            Return attr.Description
        End If

    End Function
    ''' <summary>
    ''' Same field lookup as ndToString, but it reads clsNoteAttribute and returns Nothing when the
    ''' member has no note.
    ''' </summary>
    Public Function ndGetNote(ByVal en As [Enum]) As String

        Dim fi As FieldInfo = en.GetType.GetField(en.ToString)
        Dim attr As clsNoteAttribute = Attribute.GetCustomAttribute(fi, GetType(clsNoteAttribute))
        If IsNothing(attr) Then
            Return Nothing
        Else
            Return attr.ndNote
        End If

    End Function

    ''' <summary>
    ''' Only the type of en is used, not its value. Every member is cast to T, so T must be that
    ''' enum type, and the list comes back ordered by clsOrderAttribute through clsEnumComparer.
    ''' </summary>
    Public Function ndGetOrderList(Of T)(ByVal en As [Enum]) As List(Of T)

        Dim lst As New List(Of T)
        For Each el As T In System.Enum.GetValues(en.GetType)
            lst.Add(el)
        Next

        lst.Sort(New clsEnumComparer(Of T))

        Return lst

    End Function
    ''' <summary>
    ''' Compares enum members by their clsOrderAttribute ordinal. A member without the attribute
    ''' counts as -1, so it sorts before any member marked 0 or higher. List.Sort is not stable, so
    ''' members with equal ordinals come out in no fixed order.
    ''' </summary>
    Public Class clsEnumComparer(Of T)
        Implements IComparer(Of T)

        Public Function Compare(ByVal el1 As T, ByVal el2 As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare

            ' The field lookup uses el1's type for both arguments, so both must belong to the same
            ' enum.
            Dim t1 As Type = el1.GetType
            Dim fi1 As FieldInfo = t1.GetField(el1.ToString)
            Dim fi2 As FieldInfo = t1.GetField(el2.ToString)

            Dim attr1 As clsOrderAttribute = Attribute.GetCustomAttribute(fi1, GetType(clsOrderAttribute))
            Dim attr2 As clsOrderAttribute = Attribute.GetCustomAttribute(fi2, GetType(clsOrderAttribute))

            Dim ordin As Integer = -1
            Dim ordin1 As Integer = -1

            If Not IsNothing(attr1) Then
                ordin = attr1.ndOrdine
            End If
            If Not IsNothing(attr2) Then
                ordin1 = attr2.ndOrdine
            End If

            ' For example, ordinals 3 and 1 give 3.CompareTo(1) = 1, so el2 sorts first.
            Return ordin.CompareTo(ordin1)

        End Function
    End Class
    ''' <summary>
    ''' Attribute that attaches free text to an enum member; ndGetNote reads it back.
    ''' </summary>
    Public Class clsNoteAttribute
        Inherits Attribute

        Private _note As String

        Public Sub New()
        End Sub
        Public Sub New(ByVal value As String)
            Me._note = value
        End Sub

        Public Property ndNote() As String
            Get
                ndNote = Me._note
            End Get
            Set(ByVal value As String)
                Me._note = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Attribute that holds the sort ordinal read by clsEnumComparer; the parameterless constructor
    ''' leaves it at 0.
    ''' </summary>
    Public Class clsOrderAttribute
        Inherits Attribute

        Private _ordine As Integer

        Public Sub New()
        End Sub
        Public Sub New(ByVal value As Integer)
            Me._ordine = value
        End Sub

        Public Property ndOrdine() As Integer
            Get
                ndOrdine = Me._ordine
            End Get
            Set(ByVal value As Integer)
                Me._ordine = value
            End Set
        End Property
    End Class

End Module
