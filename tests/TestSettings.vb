' The tests share one X display, one slapd and the program's data folder: they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
