' The processors and forms share MyApp.config and the stand-ins' stores: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
