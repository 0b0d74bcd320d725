Namespace Employees.NewEmploymentWizzard.Services

End Namespace
