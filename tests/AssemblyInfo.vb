' WinForms tests run one at a time: parallel ones crash libgdiplus under Mono.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
