'La clase de la página es pública para que el host genere la página a partir de ella
Partial Public Class frm_cat_catalogo_equipo
End Class
