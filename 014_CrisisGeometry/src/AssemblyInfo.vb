' Assembly attributes of Crisis.Geometry.
<Assembly: CLSCompliant(True)>
