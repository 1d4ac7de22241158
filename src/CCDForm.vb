Namespace PLCAP
    ''' <summary>
    ''' The manual-positioning dialog: the operator clicks the point on the image and types its
    ''' angle. Pos is the clicked pixel's offset from (org_x, org_y), laid onto the machine's axes.
    ''' </summary>
    Public Class CCDForm
        Inherits Form

        Public Structure Position
            Public X, Y, C As Double
        End Structure

        Public org_x, org_y As Integer
        ''' <summary>
        ''' The image axis that feeds X and Y: 0 the column, 1 the row; -1 gives X from the column
        ''' and Y from the row.
        ''' </summary>
        Public AxisX, AxisY As Short
        Public AxisX_Negate, AxisY_Negate As Boolean
        Private Picked As Point
        Private ReadOnly Picture As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize, .Cursor = Cursors.Cross}
        Private ReadOnly Angle As New NumericUpDown With {.DecimalPlaces = 2, .Minimum = -360, .Maximum = 360}
        Private ReadOnly Picked_Label As New Label With {.AutoSize = True}

        Public Sub New()
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim view As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
            Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
            view.Controls.Add(Picture)
            bar.Controls.AddRange({New Label With {.Text = "C", .AutoSize = True}, Angle, ok, cancel, Picked_Label})
            Controls.AddRange({view, bar})
            AcceptButton = ok
            CancelButton = cancel
            ClientSize = New Size(800, 600)
            AddHandler Picture.MouseDown, Sub(sender, e)
                                              Picked = e.Location
                                              Picked_Label.Text = "X " & Pos.X & "  Y " & Pos.Y
                                          End Sub
        End Sub

        Public Property Str As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        ''' <summary>Shows the image; False when there is none.</summary>
        Public Function SetImage(im As Bitmap) As Boolean
            Picture.Image = im
            Return im IsNot Nothing
        End Function

        Public ReadOnly Property Pos As Position
            Get
                Dim offset() As Double = {Picked.X - org_x, Picked.Y - org_y}
                Return New Position With {
                    .X = If(AxisX_Negate, -1, 1) * offset(If(AxisX = 1, 1, 0)),
                    .Y = If(AxisY_Negate, -1, 1) * offset(If(AxisY = 0, 0, 1)),
                    .C = Angle.Value}
            End Get
        End Property
    End Class
End Namespace
