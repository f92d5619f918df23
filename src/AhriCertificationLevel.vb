''' <summary>
''' The AHRI Standard 410 certification level that GetARICert returns for a rated coil.
''' </summary>
Public Enum AhriCertificationLevel
    NotCertified
    OutsideScope
    Certified
End Enum
