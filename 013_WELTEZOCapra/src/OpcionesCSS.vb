' Three enumerations name the kinds of hazard intensity measure, vulnerability method and
' measurement unit. Each begins with Empty, so a variable of any of them defaults to Empty until a
' kind is chosen.
Option Explicit On

Public Enum TipoIntensidad
    Empty
    Peak_ground_acceleration_PGA
    Peak_ground_velocity_PGV
    Peak_ground_displacement_PGD
    Inelastic_spectral_acceleration_Sa
    Inelastic_spectral_displacement_Sd
    Elastic_spectral_acceleration_Sa
    Elastic_spectral_displacement_Sd
    Drift
    Water_Depth
    Thickness
    Unsafety_Factor
    Dynamic_pressure
    Probability
    Macroseismic_Intensity
    Gust_speed
End Enum

Public Enum TipoMetodoVul
    Empty
    Capacity
    Fragility
    Damage
    Vulnerability_1
    Vulnerability_2
    By_points
    Generic
    Flood
    Wind
    Deaths_EQ
    Deaths
    Datos_empiricos
    Interval
End Enum



Public Enum TipoUnidad
    Empty
    Acceleration_of_Gravity
    Gal
    m_s2
    m_s
    Km_h
    m
    cm
    Pa
    Psi
    Dimensionless
End Enum
