Namespace EmailConnectionManager


End Namespace
