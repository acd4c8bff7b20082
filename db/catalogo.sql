-- Catálogo pequeño que cargan el ejemplo y las pruebas
INSERT INTO empleados VALUES
  (1001, '11111111A', 'ana', 'Ana Muñoz García', 'ana123', 1, 10, 1),
  (1002, '22222222B', 'luis', 'Luis Pérez Sánchez', 'luis123', 1, 20, 1),
  (1003, '33333333C', 'marta', 'Marta Ibáñez Ruiz', 'marta123', 2, 20, 0);
INSERT INTO opciones VALUES ('MinutosTokenWS', '30');
INSERT INTO formularios VALUES (1, 'Gasto'), (2, 'Solicitud');
INSERT INTO formulario_campos VALUES
  (1, 'concepto', 'texto', 1, NULL, 1), (1, 'importe', 'texto', 0, NULL, 2), (1, 'cantidad', 'texto', 0, NULL, 3),
  (1, 'total', 'texto', 0, 'importe * cantidad', 4), (1, 'justificante', 'archivo', 0, NULL, 5),
  (2, 'motivo', 'texto', 1, NULL, 1);
INSERT INTO procesos_tipo VALUES (1, 'Solicitud de vacaciones', 2);
INSERT INTO fases VALUES
  (1, 1, 'Solicitud', 0, 0, 1), (2, 1, 'Aprobación', 0, 1, 2), (3, 1, 'Aprobada', 1, 1, 3), (4, 1, 'Rechazada', 1, 1, 4);
INSERT INTO bifurcaciones VALUES (1, 2, 1), (2, 3, 1), (2, 4, 1), (2, 1, 0);
