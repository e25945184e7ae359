' The program's connections and settings are process-wide, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
