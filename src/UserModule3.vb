''' <summary>
''' Declares an empty class with no members, visible only within this assembly.
''' </summary>
Friend Class UserModule3

End Class
