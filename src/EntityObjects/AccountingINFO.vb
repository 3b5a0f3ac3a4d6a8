Namespace EntityObjects


End Namespace
