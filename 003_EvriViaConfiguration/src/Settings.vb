#Region " Imports "

Imports System.Collections.ObjectModel
Imports System.Drawing

#End Region

''' <summary>
''' Das Settings-Objekt repräsentiert die persistenten Informationen, die initial
''' beim Programm laden festgelegt und bei Programmende gespeichert werden sollen.
''' </summary>
Public Class Settings

#Region " Constructor / Destructor "
  ''' <summary>
  ''' Setzt den Namen der Einstellungen.
  ''' Der Name MUSS gesetzt werden, da er als Eindeutigkeitskriterium in der
  ''' SettingsCollection benötigt wird.
  ''' </summary>
  ''' <param name="Name">Name der Einstellungen als Bezeichner</param>
  Public Sub New(ByVal Name As String)
    Me.Name = Name
  End Sub

  ''' <summary>
  ''' Das Standard-Constructor wird für die XML-Serialisierung benötigt.
  ''' </summary>
  Public Sub New()
  End Sub

#End Region

#Region " Public fields "

  ''' <summary>
  ''' Name der Einstellungen als Identifizierer.
  ''' </summary>
  Public Name As String

#End Region

End Class

''' <summary>
''' Abstrahiert eine Dialogbox.
''' </summary>
<Serializable()> _
Public Class WindowSettings
  Inherits Settings

#Region " Constructor "

  ''' <summary>
  ''' Setzen des eindeutigen Identifiers.
  ''' </summary>
  ''' <param name="Name">Identifier für diese Dialogbox, z.B. type.FullName</param>
  Public Sub New(ByVal Name As String)
    MyBase.New(Name)
  End Sub
  ''' <summary>
  ''' Das Default-Constructor wird für die XML-Serialisierung benötigt.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' Koordinaten der Dialogbox auf dem Monitor bzw. relativ zum MDI-Parent.
  ''' </summary>
  Public Location As Point

  ''' <summary>
  ''' Breite und Höhe der Dialogbox.
  ''' </summary>
  Public Size As Size

#End Region

End Class

''' <summary>
''' Abstrahiert eine Sammlung von Einstellungen.
''' </summary>
''' <remarks>
''' Wird beim Programmstart geladen und zum Progammende gespeichert.
''' </remarks>
<Serializable()> _
Public Class SettingsCollection
  Inherits KeyedCollection(Of String, Settings)

#Region " KeyedCollection implementation "
  ''' <summary>
  ''' Liefert den Eindeutigkeitsidentifier für die Collection.
  ''' </summary>
  Protected Overrides Function GetKeyForItem(ByVal Item As Settings) As String
    ' Name is the key, so adding two settings with the same name throws ArgumentException, and
    ' Name must not change while the item is in the collection.
    Return Item.Name
  End Function
#End Region

#Region " Saving / Loading "

  ''' <summary>
  ''' Sammlung von Typen für die XML-Serialisierung.
  ''' </summary>
  Private Shared Types() As System.Type

  ''' <summary>
  ''' Sammlung von Attribut-Überschreibungen für die XML-Serialisierung.
  ''' </summary>
  Private Shared AttrOverrides As New Xml.Serialization.XmlAttributeOverrides
  ''' <summary>
  ''' Standard-Typ der Collection.
  ''' </summary>
  Private Shared MyType As System.Type = GetType(SettingsCollection)
  ''' <summary>
  ''' Liefert eine Sammlung von Typen, die serialisiert werden.
  ''' </summary>
  Shared Sub New()
    ' Sammeln der Type-Objekte für die XML Serialisierung
    Dim list As New Collections.ObjectModel.Collection(Of Type)
    Dim asm As System.Reflection.Assembly
    Dim mod1 As System.Reflection.Module
    Dim objectType, derivedType As Type
    Dim typeAttr As System.Xml.Serialization.XmlTypeAttribute
    Dim objInheritingAttributes As System.Xml.Serialization.XmlAttributes

    ' Sammle alle Typen, die von Settings abgeleitet sind.
    For Each asm In System.AppDomain.CurrentDomain.GetAssemblies()
      For Each mod1 In asm.GetModules()
        Try
          ' GetTypes throws ReflectionTypeLoadException if a type cannot be loaded; the catch
          ' then skips every type of that module.
          For Each derivedType In mod1.GetTypes
            objectType = derivedType
            ' Walks up the base types; it ends at Settings itself or at Nothing, so Settings and
            ' every type derived from it are collected, at any depth.
            While Not objectType Is Nothing AndAlso Not objectType Is GetType(Settings)
              objectType = objectType.BaseType()
            End While
            ' Wenn es ein abgeleiteter Type ist, dann hinzufügen und Attributes anpassen
            If Not objectType Is Nothing Then
              list.Add(derivedType)
              objInheritingAttributes = New Xml.Serialization.XmlAttributes
              typeAttr = New Xml.Serialization.XmlTypeAttribute
              typeAttr.TypeName = derivedType.FullName
              objInheritingAttributes.XmlType = typeAttr
              ' Each derived type is written under its full name, so types with the same short
              ' name in different namespaces still get separate XML type names.
              AttrOverrides.Add(derivedType, objInheritingAttributes)
            End If
          Next
        Catch ex As System.Reflection.ReflectionTypeLoadException
          'continue
        End Try
      Next
    Next

    ReDim Types(list.Count - 1)
    list.CopyTo(Types, 0)
  End Sub
  ''' <summary>
  ''' Erstellen eines Serializers für diese Collection.
  ''' </summary>
  Private Shared Function GetSerializer() As Xml.Serialization.XmlSerializer
    Return New Xml.Serialization.XmlSerializer( _
          MyType, _
          AttrOverrides, _
          Types, _
          New Xml.Serialization.XmlRootAttribute(MyType.FullName), _
          "http://www.evrivia.example/")
  End Function
  ''' <summary>
  ''' Speichern der aktuellen Einstellungen in einer Datei.
  ''' </summary>
  ''' <param name="Filename">Dateiname</param>
  Public Sub Save(ByVal Filename As String)
    ' FileMode.Create overwrites an existing file; if serializing fails, the file is left
    ' truncated or partly written.
    Dim stream As System.IO.Stream = System.IO.File.Open(Filename, IO.FileMode.Create)
    Try
      Dim ser As Xml.Serialization.XmlSerializer = GetSerializer()
      ser.Serialize(stream, Me)
    Finally
      stream.Close()
    End Try
  End Sub
  ''' <summary>
  ''' Laden der Einstellungen in einer Datei.
  ''' </summary>
  ''' <param name="Filename">Dateiname</param>
  Public Shared Function Load(ByVal Filename As String) As SettingsCollection
    ' FileMode.Open throws FileNotFoundException when the file does not exist, for example on
    ' the first start.
    Dim stream As System.IO.Stream = System.IO.File.Open(Filename, IO.FileMode.Open)
    Try
      ' Items are added back through the collection, so a file with duplicate names fails here
      ' just like a duplicate Add.
      Return CType(GetSerializer.Deserialize(stream), SettingsCollection)
    Finally
      stream.Close()
    End Try
  End Function

#End Region

End Class
