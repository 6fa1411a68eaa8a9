-- Collection vouchers: the header number (LAST_INSERT_ID) that groups the lines of tbl_cuentasxcobrard.
CREATE TABLE tbl_cuentaxcobrarv (
  id INT NOT NULL AUTO_INCREMENT,
  fecha DATETIME NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
