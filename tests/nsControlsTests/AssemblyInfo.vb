' WinForms di Mono non regge form creati da più thread insieme: i test girano uno alla volta.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
