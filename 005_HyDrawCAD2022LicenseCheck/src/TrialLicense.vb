''' <summary>
''' Exposes trial identity data as one byte array shared across the assembly; only the array
''' reference is read-only, not its elements.
''' </summary>
Module TrialLicense
    ' Placeholder: supply the trial identity data generated for the product by the licensing service.
    Friend ReadOnly TrialIdentityData() As Byte = {&H0}
End Module
