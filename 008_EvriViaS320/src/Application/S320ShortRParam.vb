Namespace Application

    ''' <remarks>Note that this is the "old" S320 R-Parameter compound - it is very similar to the S320ShortXYZ compound used in the X-Channel subscriptions.</remarks>
    Public Class S320ShortRParam
        Inherits DataTypes.S320CompoundData

#Region "Public Members"

        Public Value As New DataTypes.S320Float(0)
        Public ErrorCode As New DataTypes.S320Integer

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The value comes first, then the error code. Write uses the same order.
        ''' </summary>
        Public Overrides Sub Read(ByVal Data As Util.RawData)
            Value.Read(Data)
            ErrorCode.Read(Data)
        End Sub

        Public Overrides Sub Write(ByVal Data As Util.RawData)
            Value.Write(Data)
            ErrorCode.Write(Data)
        End Sub

#End Region

#Region "Initialization"

        ''' <summary>
        ''' Both fields are created by their initializers, so a new instance is ready to read.
        ''' </summary>
        Public Sub New()
            MyBase.new
        End Sub

#End Region

    End Class

End Namespace
