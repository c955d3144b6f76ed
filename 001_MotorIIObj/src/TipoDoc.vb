' Declares the TipoDoc class, which holds no fields, properties or methods.
Imports BasBE100

Public Class TipoDoc

End Class
