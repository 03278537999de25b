' Tests share the program's static state (the device stand-ins, ErrorManager, DbAccess's cache)
' and its forms, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
