' Defines a small family of exceptions rooted at SampleException, which derives from
' ApplicationException. Each one overrides Message to return fixed text built when it is read,
' rather than passing text to the base constructor. Catching SampleException therefore handles all
' of them. MediaNotFoundException alone carries state: a file name that is added to its message
' when non-empty.
#Region " Exceptions "

Public Class SampleException
    Inherits System.ApplicationException

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The text is rebuilt from vbLf-joined lines on every read, and the parameterless constructor
    ''' leaves the base message unused.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Dim strMessage As String = String.Empty
            strMessage = "Generic application error. Enable" & vbLf
            strMessage &= "debug output for detailed information."
            Return strMessage
        End Get
    End Property
End Class

''' <summary>
''' Derives from SampleException, so a handler for the base type also catches it.
''' </summary>
Public Class NoCompatibleDevicesException
    Inherits SampleException

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            Dim strMessage As String = String.Empty
            strMessage = "This sample cannot run in a desktop" & vbLf
            strMessage &= "window with the current display settings." & vbLf
            strMessage &= "Please change your desktop settings to a" & vbLf
            strMessage &= "16- or 32-bit display mode and re-run this" & vbLf
            strMessage &= "sample."
            Return strMessage
        End Get
    End Property
End Class

Public Class NullReferenceDeviceException
    Inherits SampleException

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            Dim strMessage As String = String.Empty
            strMessage = "Warning: Nothing will be rendered." & vbLf
            strMessage &= "The reference rendering device was selected, but your" & vbLf
            strMessage &= "computer only has a reduced-functionality reference device" & vbLf
            strMessage &= "installed.  Install the DirectX SDK to get the full" & vbLf
            strMessage &= "reference device." & vbLf
            Return strMessage
        End Get
    End Property
End Class

Public Class ResetFailedException
    Inherits SampleException

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            Dim strMessage As String = String.Empty
            strMessage = "Could not reset the Direct3D device."
            Return strMessage
        End Get
    End Property
End Class

Public Class MediaNotFoundException
    Inherits SampleException

    Private mediaFile As String

    Public Sub New(ByVal filename As String)
        mediaFile = filename
    End Sub

    ''' <summary>
    ''' An empty name makes the length check below drop the file line from the message.
    ''' </summary>
    Public Sub New()
        mediaFile = String.Empty
    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            Dim strMessage As String = String.Empty
            strMessage = "Could not load required media."
            ' Only a non-empty name is appended after a CRLF. For example, "a.bmp" yields "Could
            ' not load required media." followed by a new line with "File: a.bmp".
            If mediaFile.Length > 0 Then
                strMessage &= String.Format(vbCrLf & "File: {0}", mediaFile)
            End If
            Return strMessage
        End Get
    End Property
End Class

#End Region
