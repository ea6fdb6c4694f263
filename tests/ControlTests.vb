''' <summary>
''' Checks LegacyBar's value and peak rectangles horizontally, vertically and disabled, then drives
''' SoundPreview on a shown form through play, stop, looping and clearing its sound, reaching its
''' inner controls by their control names.
''' </summary>
Public Class ControlTests
    <Fact> Public Sub LegacyBarRectangles()
        Dim Bar As New LegacyBar() With {.Width = 100, .Height = 20, .PeakVisible = True}
        Bar.Value = 0.5F : Bar.Peak = 0.75F
        ' Horizontal: a value of 0.5 over width 100 fills 50 pixels from the left, and a peak of
        ' 0.75 is a one-pixel line at x 75.
        Assert.Equal(New Rectangle(0, 0, 50, 20), Bar.ValueRectangle)
        Assert.Equal(New Rectangle(75, 0, 1, 20), Bar.PeakRectangle)
        Bar.Orientation = Orientation.Vertical
        ' Vertical fills from the bottom: 0.5 of height 20 starts at y 10 with height 10, and the
        ' 0.75 peak sits at 20 - 15 = 5.
        Assert.Equal(New Rectangle(0, 10, 100, 10), Bar.ValueRectangle)
        Assert.Equal(New Rectangle(0, 5, 100, 1), Bar.PeakRectangle)
        Bar.Disabled = True
        Bar.Value = 1.0F
        ' Still vertical; a full value fills the whole bar even while disabled.
        Assert.Equal(New Rectangle(0, 0, 100, 20), Bar.ValueRectangle)
    End Sub

    <Fact> Public Sub SoundPreviewPlaysAndStops()
        Using Form As New Form(), Preview As New SoundPreview()
            Form.Controls.Add(Preview)
            Form.Show()
            Dim Meter As LegacyBar = Preview.Controls.Find("Bar2", True)(0)
            Dim Button As Button = Preview.Controls.Find("Button1", True)(0)
            Preview.Sound = New LegacyPCMWAVAudio(1, 2, 8000, 8, New Byte(15999) {})
            ' With the 8-bit sound the meter is disabled; the 16-bit sound on the next line
            ' enables it.
            Assert.True(Meter.Disabled)
            Preview.Sound = New LegacyPCMWAVAudio(1, 2, 8000, 16, New Byte(31999) {})
            Assert.False(Meter.Disabled)
            Preview.StartSound()
            Assert.True(Preview.Playing)
            Assert.Equal("Pause", Button.Text)
            Preview.StopSound(False, True)
            Assert.False(Preview.Playing)
            Assert.Equal("Play", Button.Text)
            Assert.Equal(0.0F, CType(Preview.Controls.Find("Bar1", True)(0), LegacyBar).Value)
            ' Looping a 100 ms sound for longer than that, then unchecking Loop, still lets Play resume.
            Dim LoopBox As CheckBox = Preview.Controls.Find("CheckBox2", True)(0)
            Preview.Sound = New LegacyPCMWAVAudio(1, 2, 8000, 16, New Byte(3199) {})
            LoopBox.Checked = True
            Preview.StartSound()
            ' Waiting 250 ms lets the 100 ms sound play past its end more than once while looping.
            Threading.Thread.Sleep(250)
            LoopBox.Checked = False
            Preview.StartSound()
            Assert.True(Preview.Playing)
            ' Clearing the sound disables the meter again and stops playback.
            Preview.Sound = Nothing
            Assert.True(Meter.Disabled)
            Assert.False(Preview.Playing)
        End Using
    End Sub
End Class
