' Stand-in for System.IO.Ports.SerialPort, compiled into both programs where they are built off
' Windows (Mono). Mono's SerialPort throws NotImplementedException on ReceivedBytesThreshold, which
' both programs set; on .NET it only tunes the DataReceived event, which neither program handles.
' This class keeps that value and hands every other member on to Mono's own SerialPort.
Namespace Global.System.IO.Ports
    Public Class SerialPort
        Inherits ComponentModel.Component

        Private ReadOnly port As Object = Activator.CreateInstance(Type.GetType("System.IO.Ports.SerialPort, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"))

        Public Sub New()
        End Sub

        Public Sub New(container As ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' The value is only stored, and nothing reads it. System.IO.Ports.SerialPort refuses zero
        ''' or negative values with ArgumentOutOfRangeException, but this stub accepts any number.
        ''' </summary>
        Public Property ReceivedBytesThreshold As Integer = 1

        Public Property PortName As String
            Get
                Return port.PortName
            End Get
            Set(value As String)
                port.PortName = value
            End Set
        End Property

        Public Property BaudRate As Integer
            Get
                Return port.BaudRate
            End Get
            Set(value As Integer)
                port.BaudRate = value
            End Set
        End Property

        Public Property ReadBufferSize As Integer
            Get
                Return port.ReadBufferSize
            End Get
            Set(value As Integer)
                port.ReadBufferSize = value
            End Set
        End Property

        Public Property ReadTimeout As Integer
            Get
                Return port.ReadTimeout
            End Get
            Set(value As Integer)
                port.ReadTimeout = value
            End Set
        End Property

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return port.IsOpen
            End Get
        End Property

        Public ReadOnly Property BytesToRead As Integer
            Get
                Return port.BytesToRead
            End Get
        End Property

        Public Sub Open()
            port.Open()
        End Sub

        Public Sub Close()
            port.Close()
        End Sub

        Public Sub Write(text As String)
            port.Write(text)
        End Sub

        Public Sub Write(buffer As Char(), offset As Integer, count As Integer)
            port.Write(buffer, offset, count)
        End Sub

        Public Function Read(buffer As Char(), offset As Integer, count As Integer) As Integer
            Return port.Read(buffer, offset, count)
        End Function

        Public Function ReadChar() As Integer
            Return port.ReadChar()
        End Function

        Public Function ReadByte() As Integer
            Return port.ReadByte()
        End Function

        Public Sub DiscardInBuffer()
            port.DiscardInBuffer()
        End Sub

        Public Sub DiscardOutBuffer()
            port.DiscardOutBuffer()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then port.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
