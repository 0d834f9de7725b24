''' <summary>
''' Prints DeviceManager's device ID and exits 0, or reports an error on standard error and exits 1
''' when none is returned.
''' </summary>
Module Program
    Function Main() As Integer
        Dim id As String = DeviceManager.GetDeviceID()
        If id Is Nothing Then
            Console.Error.WriteLine("KernelIoControl failed: no device ID.")
            Return 1

        End If
        Console.WriteLine(id)
        Return 0

    End Function

End Module
