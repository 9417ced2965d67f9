' Every test shares ObdeTec's one connection object (ConexionBD.conexion): one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
