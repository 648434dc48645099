Imports Fensavex.Db
Imports Ds = CustomerManagerDataConvert.Ds


Partial Class Controller

End Class 'Controller
