UPDATE dbo.INT_Configuracion SET Numero_Licencia = 'Licencia 0002';
