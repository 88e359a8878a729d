' Manages one numbered published data item together with its subscriber list. HandleSubscriptions
' serializes the item into a reusable buffer and hashes the bytes. For each subscription, it then
' removes the subscription, sends the changed data, or resends unchanged data, depending on the
' timing limits read from the owning Publisher. DataSetList keys the data sets by Number, so a
' second set with the same number cannot be added.
Imports EvriVia.S320.DataTypes
Imports EvriVia.Util
Imports System.Collections.ObjectModel
Imports System.Net

Namespace Publish

Public Class DataSet
  ' <class name="DataSet">

  Private mPublisher As Publisher
  Private mNum As Integer
  Private mData As IS320Data
  Private mRawData As New RawData(256)
  Private mHashValue() As Byte
  Private mSubscriptionList As New SubscriptionList

  ' <prop name="Publisher" type="Publisher" />

  Public Property Publisher() As Publisher
    Get
      Publisher = mPublisher
    End Get
    Friend Set(ByVal Val As Publisher)
      mPublisher = Val
    End Set
  End Property

  ' <prop name="Num" type="Integer" />

  Public ReadOnly Property Number() As Integer
    Get
      Number = mNum
    End Get
  End Property

  Friend Function ValidSubscription(ByVal DataOffs As Integer, ByVal DataSize As Integer) As Boolean
    ' The requested window must lie inside the serialized data and span no more than 1500 bytes.
    ' With a RawSize of 100, offset 90 and size 20 is refused because 110 > 100.
    If DataOffs < 0 OrElse DataOffs + DataSize > mData.RawSize OrElse DataSize > 1500 Then
      Return False
    End If
    Return True
  End Function

  Friend Function FindSubscription(ByVal EndPoint As IPEndPoint, ByVal DataOffs As Integer, ByVal DataSize As Integer) As Subscription
    Return mSubscriptionList.Find(EndPoint, DataOffs, DataSize)
  End Function

  Friend Sub AddSubscription(ByVal S As Subscription)
    mSubscriptionList.Add(S)
  End Sub

  ''' <summary>
  ''' mPublisher must be set before this runs once there are subscriptions, because the timeouts are
  ''' read from it.
  ''' </summary>
  Friend Sub HandleSubscriptions(ByVal Sock As Net.Sockets.Socket)
    If mSubscriptionList.Count = 0 Then
      Exit Sub
    End If

    ' Um festzustellen, ob sich Daten geändert haben, wird der hash-Wert verglichen.
    mRawData.Seek(0, IO.SeekOrigin.Begin)
    ' Truncating before writing leaves only the current serialization in the buffer, so bytes left
    ' over from an earlier, longer write cannot affect the hash.
    mRawData.SetLength(0)
    mData.Write(mRawData)
    Dim HashValue() As Byte = mRawData.HashValue

    ' Subscriptions nacheinander abarbeiten. Wenn noch beobachtet:
    Dim I As Integer = 0
    Do While I < mSubscriptionList.Count
      Dim Subscr As Subscription = mSubscriptionList(I)

      ' Beobachtung zu lange her keine neue Anfrage? -> löschen
      If Subscr.TimeSinceLastRequest >= mPublisher.RequestTimeout Then
        ' The index is not advanced after a removal, because the next subscription moves into slot
        ' I.
        mSubscriptionList.RemoveAt(I)

      Else
        ' Daten geändert?
        If Subscr.DataChanged(HashValue) Then
          ' Letztes Senden lang genug her?
          If Subscr.TimeSinceLastDataSent >= mPublisher.MinTimeBetweenUpdates Then
            ' A change that comes sooner than MinTimeBetweenUpdates after the last send is not
            ' sent on this pass.
            Subscr.SendData(Sock, mRawData, HashValue)
          End If

          ' Daten nicht geändert und Aktualisierungszeit verstrichen, Daten aber nach Modeüberstimmung ja noch senden:
        ElseIf Subscr.TimeSinceLastDataSent >= mPublisher.SendTimeout Then
          ' Unchanged data is still sent once SendTimeout has passed since the last send, so a
          ' subscriber keeps receiving data when nothing changes.
          Subscr.SendData(Sock, mRawData, HashValue)
        End If

        I += 1
      End If

    Loop

  End Sub

  Public Sub New(ByVal Number As Integer, ByVal Data As IS320Data)
    mNum = Number
    mData = Data
  End Sub

  ' </class>
End Class

Friend Class DataSetList : Inherits KeyedCollection(Of Integer, DataSet)

  Protected Overrides Function GetKeyForItem(ByVal S As DataSet) As Integer
    ' The DataSet number is the key, and KeyedCollection throws when an item with a duplicate key
    ' is added.
    Return S.Number
  End Function

  Public Sub New()
  End Sub
End Class

End Namespace
