Imports EvriVia.Core.Debug

''' <summary>
''' Maintains a bidirectional mapping from Aliases to Names (one to one) and from Names to Aliases (one to many)
''' </summary>
''' <typeparam name="TName">The type of the Names (names)</typeparam>
''' <typeparam name="TAlias">The type of the Aliases</typeparam>
Public Class Aliases(Of TName, TAlias)
  Private NameList As New Dictionary(Of TName, List(Of TAlias))
  Private AliasList As New Dictionary(Of TAlias, TName)

  ''' <summary>
  ''' Constructs the Alias List
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Adds an Alias. Same Alias maps to only one Name
  ''' </summary>
  Public Sub Add(ByVal [Alias] As TAlias, ByVal Name As TName)
    Assert(Not [Alias] Is Nothing, "")
    Assert(Not Name Is Nothing, "")
    Assert(Not AliasList.ContainsKey([Alias]), "Der Alias '" & [Alias].ToString & "' ist schon vorhanden!")
    ' Dictionary.Add throws on a duplicate or null alias even if Assert does not stop execution.
    AliasList.Add([Alias], Name)
    If Not NameList.ContainsKey(Name) Then
      NameList.Add(Name, New List(Of TAlias))
    End If
    NameList(Name).Add([Alias])
  End Sub

  ''' <summary>
  ''' Removes one Alias
  ''' </summary>
  Public Sub RemoveAlias(ByVal [Alias] As TAlias)
    If AliasList.ContainsKey([Alias]) Then
      Dim Name As TName = AliasList([Alias])
      ' The name's list can become empty but stays in NameList, so Aliases(Name) then returns an
      ' empty array.
      NameList(Name).Remove([Alias])
      AliasList.Remove([Alias])
    End If
  End Sub

  ''' <summary>
  ''' Removes the whole name and all associated Aliases 
  ''' </summary>
  Public Sub RemoveName(ByVal Name As TName)
    If NameList.ContainsKey(Name) Then
      For Each [Alias] As TAlias In NameList(Name)
        AliasList.Remove([Alias])
      Next
      NameList.Remove(Name)
    End If
  End Sub

  ''' <summary>
  ''' Removes all Aliases 
  ''' </summary>
  Public Sub Clear()
    NameList.Clear()
    AliasList.Clear()
  End Sub

  ''' <summary>
  ''' Returns the Name belonging to an alias
  ''' </summary>
  Public Function Name(ByVal [Alias] As TAlias) As TName
    ' Throws KeyNotFoundException for an unknown alias. Aliases below does the same for an unknown
    ' name.
    Return AliasList([Alias])
  End Function

  ''' <summary>
  ''' Returns a list of Aliases belonging to the Name
  ''' </summary>
  Public Function Aliases(ByVal Name As TName) As TAlias()
    Return NameList(Name).ToArray
  End Function

  ''' <summary>
  ''' Returns a String containing all informations about the Aliases
  ''' </summary>
  Public Overrides Function ToString() As String
    ToString = "Aliases (Name->Aliases): "
    Dim C() As Char = {","c, " "c}
    For Each Name As TName In NameList.Keys
      ToString &= "[" & Name.ToString & "->"
      For Each [Alias] As TAlias In NameList(Name)
        ToString &= [Alias].ToString & ", "
      Next
      ' This trims only the ", " after the last alias. For name A with aliases x and y the result
      ' is "Aliases (Name->Aliases): [A->x, y], ".
      ToString = ToString.TrimEnd(C)
      ToString &= "], "
    Next
  End Function
End Class
