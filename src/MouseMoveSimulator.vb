'Moves the mouse pointer one pixel, and back on the next call, so the system sees input
Public Class MouseMoveSimulator
    Private _offset As Integer = 1

    Public Sub SimulateMove()
        Dim position As System.Drawing.Point = Cursor.Position

        Cursor.Position = New System.Drawing.Point(position.X + _offset, position.Y)
        'At the screen's edge the pointer can't go that way: go the other way
        If Cursor.Position = position Then
            Cursor.Position = New System.Drawing.Point(position.X - _offset, position.Y)
        End If
        _offset = -_offset
    End Sub
End Class
