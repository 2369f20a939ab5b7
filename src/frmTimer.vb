''' <summary>Hidden Form=Timer, Timere kenyszeritett futtatasa OnClick es OnTick Eventnal</summary>
Friend Class frmTimer

End Class
