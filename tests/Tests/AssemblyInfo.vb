' WinForms under Mono wants one thread: the test classes run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
