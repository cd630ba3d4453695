''' <summary>
''' Keeps an ordered list of category names with no duplicates in a keyed Collection, where each
''' name is also its own key. New names go to the front by default. Adding a name that is already
''' present moves it to the front through the FirstCustomCategory setter. FromString rebuilds the
''' list from a separator-joined string and leaves "cRM" first, and ToString joins the list back in
''' its current order.
''' </summary>
Public Class clsCategories
  Private colCategories As Collection = Nothing

  Public Sub New()
    colCategories = New Collection From {
      {"cRM", "cRM"}
    }
  End Sub

  Public ReadOnly Property Count As Int32
    Get
      Return colCategories.Count
    End Get
  End Property

  Public Overrides Function ToString() As String
    Dim ReturnValue As String = String.Empty

    For Each Cat As String In colCategories
      ReturnValue &= strListSep & Cat
    Next

    If ReturnValue.StartsWith(strListSep) Then
      ReturnValue = ReturnValue.Substring(1)
    End If

    Return ReturnValue
  End Function

  Public Sub FromString(Categories As String)
    colCategories.Clear()

    If Categories.Trim.Length > 0 Then
      ' Each piece is inserted at the front, so the order reverses: A then B becomes B, A. The
      ' final Add of "cRM" then puts it before both, giving cRM, B, A.
      For Each Category As String In Categories.Replace(strListSep & " ", strListSep).Split(strListSep)
        Add(Category)
      Next
    End If

    Add("cRM")
  End Sub

  Public Property FirstCustomCategory As String
    Get
      Dim ReturnValue As String = String.Empty

      For Each Category As String In colCategories
        If Category.ToUpper <> "CRM" Then
          ReturnValue = Category
          Exit For
        End If
      Next

      Return ReturnValue
    End Get
    Set(ByVal value As String)
      If value.Trim.Length > 0 Then
        If colCategories.Contains(value) Then
          If colCategories(1) <> value Then
            Remove(value)
            Add(value)
          End If
        Else
          Add(value)
        End If
      End If
    End Set
  End Property

  Public Sub Add(ByVal Category As String, Optional ByVal Position As Int32 = 1)
    If Category.Trim.Length > 0 Then
      If Not colCategories.Contains(Category) Then
        ' Position is a 1-based Before index. On an empty collection it must be omitted, so the
        ' first item is appended instead.
        colCategories.Add(Category, Category, If(colCategories.Count > 0, CObj(Position), Nothing))
      Else
        FirstCustomCategory = Category
      End If
    End If
  End Sub

  Public Sub Remove(ByVal Category As String)
    If Category.Trim.Length > 0 Then
      If colCategories.Contains(Category) Then
        colCategories.Remove(Category)
      End If
    End If
  End Sub
End Class
