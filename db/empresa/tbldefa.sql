-- One-row defaults of the point of sale: the picture shown on each pending-order card.
CREATE TABLE tbldefa (
  imgpedido LONGBLOB NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
