' Keeps Sprite values in order in an ArrayList, boxing each one on add and unboxing a copy on
' every read. The nested enumerator steps through Count and the default Item property from index
' 0. It calls Dispose on the collection once it passes the end, and Dispose only suppresses
' finalization. Because Sprite is a structure, IndexOf and Remove(Item) match by field equality,
' so the first of two identical sprites is the one found.
Option Explicit On
Option Strict On

Public Class SpriteCollection
  Implements System.Collections.IEnumerable, IDisposable

#Region "Data Section"
  Private mobjItems As New ArrayList
#End Region

#Region "Methods Section"
  ''' <summary>
  ''' Uses the same remove-high, remove-low, insert-low, insert-high order as the layer swap.
  ''' Example: [A,B,C], swap 0 and 2: remove 2 gives [A,B], remove 0 gives [B], insert C at 0 gives
  ''' [C,B], insert A at 2 gives [C,B,A].
  ''' </summary>
  Public Sub SwapItem(ByVal Index1 As Integer, ByVal Index2 As Integer)
    If Index1 < 0 Or Index1 > mobjItems.Count - 1 Then
      Throw New ArgumentOutOfRangeException("Index1")
    End If

    If Index2 < 0 Or Index2 > mobjItems.Count - 1 Then
      Throw New ArgumentOutOfRangeException("Index2")
    End If

    If Index1 = Index2 Then
      Exit Sub
    End If

    Dim intLo As Integer = CType(IIf(Index1 < Index2, Index1, Index2), Integer)
    Dim intHi As Integer = CType(IIf(Index1 > Index2, Index1, Index2), Integer)

    Dim objLoCache As Object = mobjItems(intLo)
    Dim objHiCache As Object = mobjItems(intHi)

    mobjItems.RemoveAt(intHi)
    mobjItems.RemoveAt(intLo)
    mobjItems.Insert(intLo, objHiCache)
    mobjItems.Insert(intHi, objLoCache)
  End Sub

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return New SpriteCollectionEnumerator(Me)
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    GC.SuppressFinalize(Me)
  End Sub

  Public Class SpriteCollectionEnumerator
    Implements System.Collections.IEnumerator

    Private mobjParent As SpriteCollection
    Private CurrentEntry As Sprite
    Private mintCurrentIndex As Integer = 0

    Public Sub New(ByVal xParent As SpriteCollection)
      mobjParent = xParent
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
      Get
        Return CurrentEntry
      End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
      If mintCurrentIndex < mobjParent.Count Then
        ' CurrentEntry holds a copy, so changing a For Each loop variable does not change the
        ' stored sprites.
        CurrentEntry = mobjParent.Item(mintCurrentIndex)
        mintCurrentIndex += 1
        Return True
      Else
        mobjParent.Dispose()
        Return False
      End If
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
      mintCurrentIndex = 0
    End Sub
  End Class
#End Region

#Region "Properties Section"
  ''' <summary>
  ''' Returns the new sprite's index, which equals Count before the add.
  ''' </summary>
  Public Function [Add](ByVal Item As Sprite) As Integer
    Return mobjItems.Add(Item)
  End Function

  Public Sub Clear()
    mobjItems.Clear()
  End Sub

  Public ReadOnly Property Count() As Integer
    Get
      Return mobjItems.Count
    End Get
  End Property

  Public Function IndexOf(ByVal Item As Sprite) As Integer
    Return mobjItems.IndexOf(Item)
  End Function

  Public Sub Insert(ByVal Index As Integer, ByVal Item As Sprite)
    mobjItems.Insert(Index, Item)
  End Sub

  ''' <summary>
  ''' The getter unboxes a copy, so changing a field on the result alters nothing stored until the
  ''' whole sprite is assigned back through the setter.
  ''' </summary>
  Default Public Property Item(ByVal Index As Integer) As Sprite
    Get
      Return CType(mobjItems(Index), Sprite)
    End Get
    Set(ByVal Value As Sprite)
      mobjItems(Index) = Value
    End Set
  End Property

  Public Sub Remove(ByVal Item As Sprite)
    mobjItems.Remove(Item)
  End Sub

  Public Sub Remove(ByVal Index As Integer)
    mobjItems.RemoveAt(Index)
  End Sub

  Public Sub Remove(ByVal Index As Integer, ByVal Count As Integer)
    mobjItems.RemoveRange(Index, Count)
  End Sub
#End Region
End Class
